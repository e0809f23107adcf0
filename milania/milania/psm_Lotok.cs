/*
 * Builds a single 3D solid from fixed dimensions and returns a block reference to it, scaled by
 * the given factor. The outline is made symmetric about X=0 and swept along a straight line.
 * Lofted end caps and lofted recess shapes are then united onto it. A clone of the result goes to
 * milevo.acad_Func.CREATE_BLOCK_ELEMENTS under a fixed block name, and the working solid is
 * disposed.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.EditorInput;
using obmevel;
using obmevel.psm_knl;

namespace milania
{
    internal static class psm_Lotok
    {
        public static BlockReference create(double scale)
        {

            int largetub_d = 590;
            int smallTub_d = 400;
            int vertTube_Width = 450;
            int transion_width = 550;
            int plate_thk = 75;
            int plate_side_len = 330;
            // выштамповка
            int formQ_in = 30;

            int Len = 750;
            int heigth = 80;
            int cap_thick = 5;




            // vyst_R = (550-400)/2 = 75. This sets the inner step of the profile at X = 275-75 =
            // 200.
            double vyst_R = (transion_width - smallTub_d) / 2d;


            int vertTube_r = 200;
            int vertTube_h = 75;

            int speed = 3;
            double speedAng = System.Math.PI / 8;

            // indivDist = (590-550)/2 = 20 is the growth of the outer recess outline. mainTub_Z =
            // 3*200/2 = 300 is the Y position of the recesses after rotation.
            double indivDist = (largetub_d - transion_width) / 2d;
            double mainTub_Z = 3d * vertTube_r / 2d;

            Point3d zero = new Point3d(0, 0, 0);

            //точки для ПРЯМОЙ части заготовки
            List<Point2d> PtSweep = new List<Point2d>();
            PtSweep.Add(new Point2d(transion_width / 2d, 0));
            PtSweep.Add(new Point2d(transion_width / 2d, vertTube_Width));
            PtSweep.Add(new Point2d(transion_width / 2d - speed, vertTube_Width));
            PtSweep.Add(new Point2d(transion_width / 2d - speed, plate_thk + plate_side_len));
            PtSweep.Add(new Point2d(transion_width / 2d - vyst_R, plate_thk + plate_side_len));
            PtSweep.Add(new Point2d(transion_width / 2d - vyst_R, plate_thk + smallTub_d / 2d));
            PtSweep.Add(new Point2d(0, plate_thk));

            // 7 points become 13. (0,75) lies on X=0 and is not duplicated, so the list ends
            // (-200,275), (-200,405), (-272,405), (-272,450), (-275,450), (-275,0).
            PtSweep = acad_lib.add_Simetric_Pnts_ByY(PtSweep);
            Polyline vertTubProf = acad_lib.CreatePoly(PtSweep, 0);
            // CreatePoly reverses the list, so vertex k is list item 12-k. Bulges at 5 and 6
            // therefore curve the segments (-200,275)→(0,75) and (0,75)→(200,275), which form the
            // two sides of the bottom V.
            vertTubProf.SetBulgeAt(5, speedAng);
            vertTubProf.SetBulgeAt(6, speedAng);

            // The path is cut short by cap_thick at each end, so it spans -745 to 745. The 5-thick end
            // caps added below bring the total back to 2 * 750.
            Line ch1 = new Line(new Point3d(0, 0, -Len + cap_thick), new Point3d(0, 0, Len - cap_thick));
            Solid3d vertTub = acad_lib.Sweep(ch1, vertTubProf);





            //Ячейка штамповки
            //1 - крайняя точка
            List<Point2d> vystPt = new List<Point2d>();
            vystPt.Add(new Point2d(transion_width / 2d, 0));
            vystPt.Add(new Point2d(transion_width / 2d, heigth));
            vystPt.Add(new Point2d(transion_width / 2d - formQ_in, heigth - formQ_in));
            vystPt.Add(new Point2d(0, heigth - formQ_in));

            // Both cap outlines become 7 points, because the (0, ...) end lies on X=0. The second
            // outline is 5 higher and sits at elevation 5, so the loft makes a 5-thick cap.
            vystPt = acad_lib.add_Simetric_Pnts_ByY(vystPt);


            List<Point2d> AnlonaPt = new List<Point2d>();

            AnlonaPt.Add(new Point2d(transion_width / 2d, 0));
            AnlonaPt.Add(new Point2d(transion_width / 2d, heigth + cap_thick));
            AnlonaPt.Add(new Point2d(transion_width / 2d - formQ_in, heigth - formQ_in + cap_thick));
            AnlonaPt.Add(new Point2d(0, heigth - formQ_in + cap_thick));
            AnlonaPt = acad_lib.add_Simetric_Pnts_ByY(AnlonaPt);

            Polyline vystPl = acad_lib.CreatePoly(vystPt);
            Polyline Anlona1 = acad_lib.CreatePoly(AnlonaPt);
            Anlona1.Elevation = cap_thick;


            Solid3d AnlonaProf = acad_lib.Loft3d(vystPl, Anlona1);

            //точки для ФИТИНГА (выштамповка)
            List<Point2d> filPt = new List<Point2d>();
            filPt.Add(new Point2d(vertTube_r / 2d, 0));
            filPt.Add(new Point2d(vertTube_r / 2d, vertTube_h));

            filPt.Add(new Point2d(-vertTube_r / 2d, vertTube_h));

            filPt.Add(new Point2d(-vertTube_r / 2d, 0));
            //точки для ФИТИНГА   ОБВОДКА
            List<Point2d> filPt1 = new List<Point2d>();
            filPt1.Add(new Point2d(vertTube_r / 2d + indivDist, 0));
            filPt1.Add(new Point2d(vertTube_r / 2d + indivDist, vertTube_h + indivDist));


            filPt1.Add(new Point2d(-vertTube_r / 2d - indivDist, vertTube_h + indivDist));

            filPt1.Add(new Point2d(-vertTube_r / 2d - indivDist, 0));



            Polyline filProf = acad_lib.CreatePoly(filPt);


            Polyline filProf1 = acad_lib.CreatePoly(filPt1);
            filProf1.Elevation = indivDist;
            // A ruled loft from a 200×75 rectangle at Z=0 to a 240×95 one at Z=20, giving a
            // widening recess shape.
            Solid3d filTub = acad_lib.Loft3d(filProf, filProf1);

            // A +90° turn about X maps (x,y,z) to (x,-z,y). The sweep path therefore runs along Y
            // from -745 to 745, and the profile's Y becomes Z.
            vertTub.TransformBy(Matrix3d.Rotation(System.Math.PI * 0.5, Vector3d.XAxis, zero));

            //углубление
            filTub.TransformBy(Matrix3d.Rotation(System.Math.PI * 0.5, Vector3d.XAxis, zero));
            filTub.TransformBy(Matrix3d.Rotation(System.Math.PI * 0.5, Vector3d.ZAxis, zero));
            filTub.TransformBy(Matrix3d.Displacement(new Vector3d(-largetub_d / 2d, mainTub_Z, 0)));

            //отверстие
            Solid3d filTub2 = filTub.Clone() as Solid3d;
            // A half turn about the vertical axis through (0,300) moves the copy to the opposite X
            // side. The next half turn, about the origin, copies that pair once more.
            filTub2.TransformBy(Matrix3d.Rotation(System.Math.PI, Vector3d.ZAxis, new Point3d(0, mainTub_Z, 0)));
            filTub.BooleanOperation(BooleanOperationType.BoolUnite, filTub2);

            //отверстие с противоположной стороны
            Solid3d filTub3 = filTub.Clone() as Solid3d;
            filTub3.TransformBy(Matrix3d.Rotation(System.Math.PI, Vector3d.ZAxis, zero));
            filTub.BooleanOperation(BooleanOperationType.BoolUnite, filTub3);



            //заглушка
            AnlonaProf.TransformBy(Matrix3d.Rotation(System.Math.PI * 0.5, Vector3d.XAxis, zero));
            // After the turn the cap spans Y -5 to 0, and the shift moves it to 745..750 at the
            // path end. The half turn below places the second cap at -750..-745.
            AnlonaProf.TransformBy(Matrix3d.Displacement(new Vector3d(0, Len, 0)));


            vertTub.BooleanOperation(BooleanOperationType.BoolUnite, AnlonaProf.Clone() as Solid3d);

            AnlonaProf.TransformBy(Matrix3d.Rotation(System.Math.PI, Vector3d.ZAxis, zero));
            vertTub.BooleanOperation(BooleanOperationType.BoolUnite, AnlonaProf);
            vertTub.BooleanOperation(BooleanOperationType.BoolUnite, filTub);


            List<Entity> ents = new List<Entity>();

            // Only a clone is handed to the block call, so disposing vertTub afterwards does not
            // affect the block contents.
            ents.Add(vertTub.Clone() as Entity);


            string BlockNane = "_PSM_3D_VDS_LOTOK_450_OSNOVA";


            BlockReference ent = milevo.acad_Func.CREATE_BLOCK_ELEMENTS(ref ents, BlockNane, zero, scale);


            if (!vertTub.IsDisposed)
            {
                vertTub.Dispose();
            }

            return ent;

        }
    }
}
