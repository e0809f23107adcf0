/*
 * Turns well and pipe data into 3D solids in the active AutoCAD drawing, and adds helpers for
 * arcs, hatches and scaling. A well runs COMM_EXIST_DRAW_COL, then comm_3d_exitst_well, then
 * Add_Body and Solid_Sweep. A pipe network runs comm_3d_exitst_network, which uses
 * Get_Zem_From_Pnt, offsetXY and Solid_Sweep. Both paths read ground heights from the shared
 * surfaces psm_Vars.Treangles and RedTreangles. The callers add the temporary profile entities to
 * the drawing first, because Solid_Sweep reads them by ObjectId, and delete them after the sweep.
 */
using System;
using System.Windows.Forms;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace milania
{ 
/// <summary>
/// PntInArc is an instance method, while every other member is static; the class itself keeps no
/// fields.
/// </summary>
public class c_psm_functions
{
     /// <summary>
     /// The swept solid is returned without being appended to a database, so the caller must add it
     /// to the drawing.
     /// </summary>
     public static Solid3d COMM_MAKE_LESTNICA(Polyline profilHorizontal, Curve cur)
    {
        return milania.c_psm_functions.Solid_sweep1(profilHorizontal, cur);
    }

	/// <summary>
	/// Measures the distance along the picket's arc from its start to the picket's XY position at Z
	/// 0; ArcData must hold an Arc or the cast throws.
	/// </summary>
	public double PntInArc(obmevel.psm_knl.psm_Kernel.piket pik, double dopusk=0.0001)
        {
 Arc a = (Arc)(pik.ArcData);

 Autodesk.AutoCAD.Geometry.Point3d pnt = new Point3d(pik.x, pik.y, 0.0);

 return a.GetDistAtPoint(pnt);
        }
	/// <summary>
	/// Splits the arc at the middle of its parameter range; if the split does not give exactly two
	/// curves, both outputs stay null and it returns false.
	/// </summary>
	public static bool DivideArc2(Arc arc, out Arc arc1, out Arc arc2)
    {
        arc1 = arc2 = null;
        DoubleCollection collect = new DoubleCollection();
        collect.Add(arc.StartParam);
        // For example, parameters 0 and π give a split point at π/2, halfway along the arc.
        collect.Add((arc.StartParam + arc.EndParam) * 0.5);
        collect.Add(arc.EndParam);
        DBObjectCollection objs = arc.GetSplitCurves(collect);
        // GetSplitCurves returns new objects, so the two pieces are independent of the source arc.
        if (objs.Count == 2)
        {
            arc1 = objs[0] as Arc;
            arc2 = objs[1] as Arc;
            return true;
        }
        return false;
    }

 	/// <summary>
 	/// Builds a geometry arc from the entity's centre, normal, radius and angles, using a vector
 	/// perpendicular to the normal as the angle reference.
 	/// </summary>
 	public static CircularArc3d GetGeArc3dFromArc(Arc arc)
    {
        return new CircularArc3d(arc.Center, arc.Normal,arc.Normal.GetPerpendicularVector(),arc.Radius, arc.StartAngle,arc.EndAngle);
    }
	public static Arc GetArcFromGeArc3d(CircularArc3d arc3d)
    {
        Arc arcomCircle = null;
        Point3d center = arc3d.Center;
        Vector3d normal = arc3d.Normal;
        Vector3d referenceVector = arc3d.ReferenceVector;     
        using (Plane boundingPlane = new Plane(center, normal))
        {
            // Geometry-arc angles are measured from its reference vector, while Arc angles are
            // measured from the plane's X axis. Adding the reference vector's in-plane angle
            // converts between them: a reference at π/2 turns a 0..π/2 arc into π/2..π.
            double angelo = referenceVector.AngleOnPlane(boundingPlane);
            arcomCircle = new Arc(center, normal, arc3d.Radius,
                arc3d.StartAngle + angelo, arc3d.EndAngle + angelo);
        }
        return arcomCircle;
    }
  	public static void GetArc2(CircularArc3d arc3d, out Arc arc1, out Arc arc2)
    {
        // The intermediate Arc is disposed here; the split pieces passed out are separate objects
        // and survive it.
        using (Arc arc = GetArcFromGeArc3d(arc3d))
        {
            DivideArc2(arc, out arc1, out arc2);
        }
    }

    /******   ACAD.NET.   ******/
        public static void bublick()
    {
        // Builds a ring-shaped ANGLE hatch at 45° between two circles of radius 1 and 0.5 at the
        // default centre, all in model space.
        Document doc = Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;

        using (Transaction ts = db.TransactionManager.StartTransaction())
        {
          BlockTable bt = ts.GetObject(db.BlockTableId, OpenMode.ForWrite) as BlockTable;
          BlockTableRecord btr = ts.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;


          Hatch hatch = new Hatch();

                 hatch.SetHatchPattern(HatchPatternType.PreDefined, "ANGLE"); 
                 hatch.PatternScale = 0.1; 
                 hatch.PatternAngle = (Math.PI/180)*45; 
                 hatch.SetHatchPattern(HatchPatternType.PreDefined, "ANGLE");

          Circle c1 = new Circle();
          c1.Radius = 1;

          Circle c2 = new Circle();
          c2.Radius = 0.5;
          // The circles and the hatch go into the database before the loops are appended, because
          // the associative loops are built from the circles' ObjectIds.
          ObjectId idc1 = btr.AppendEntity(c1);
          ObjectId idc2 = btr.AppendEntity(c2);

          btr.AppendEntity(hatch);
          ts.AddNewlyCreatedDBObject(c1, true);
          ts.AddNewlyCreatedDBObject(c2, true);
          ts.AddNewlyCreatedDBObject(hatch, true);

          ObjectId[] ar = { idc1 };
          ObjectIdCollection ids = new ObjectIdCollection(ar);
          // The first call adds the outer circle as the outer boundary; the second adds the small
          // circle as a hole.
          acadnet_Hath_LoopsObj(ref hatch, ids, HatchLoopTypes.Outermost);



          ObjectId[] ar2 = { idc2 };
          ObjectIdCollection ids2 = new ObjectIdCollection(ar2);
          acadnet_Hath_LoopsObj(ref hatch, ids2, HatchLoopTypes.External);//внутренний контур

          ts.Commit();
        }
    }

    /// <summary>
    /// Opens the hatch for write and marks it associative before appending, so the loop stays tied
    /// to its boundary objects. EvaluateHatch then recomputes the fill; a null collection leaves
    /// the loops unchanged.
    /// </summary>
    public static void acadnet_Hath_LoopsObj(ref Hatch entH,
                                         ObjectIdCollection IDColl,
                                         HatchLoopTypes mode)
    {
        entH.UpgradeOpen();
        entH.Associative = true;//это устанавливаем через диалоговое окно
        if (IDColl != null)
        {
            entH.AppendLoop(mode, IDColl);
            entH.EvaluateHatch(true);
        }
    }

	/// <summary>
	/// Draws a SOLID hatch inside a closed 4 by 1 rectangle that is first scaled by mas about the
	/// origin.
	/// </summary>
	public static void test_addHatch(double mas)
    {
        Document doc = Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;

        using (Transaction ts = db.TransactionManager.StartTransaction())
        {
            BlockTable bt = ts.GetObject(db.BlockTableId, OpenMode.ForWrite) as BlockTable;
            BlockTableRecord btr = ts.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;


            Hatch hatch = new Hatch();
            hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");
            hatch.PatternScale = 0.5;
            hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID");

            Polyline pline = new Polyline();
            // Every vertex is inserted at index 0, so the final order is reversed: (0,1), (4,1),
            // (4,0), (0,0).
            pline.AddVertexAt(0, new Point2d(0, 0), 0, 0, 0);
            pline.AddVertexAt(0, new Point2d(4, 0), 0, 0, 0);
            pline.AddVertexAt(0, new Point2d(4, 1), 0, 0, 0);
            pline.AddVertexAt(0, new Point2d(0, 1), 0, 0, 0);
            pline.Closed = true;
            ObjectId id1 = btr.AppendEntity(pline);
            btr.AppendEntity(hatch);
            ts.AddNewlyCreatedDBObject(pline, true);
            ts.AddNewlyCreatedDBObject(hatch, true);

            Entity plineEnt = pline;
            // The rectangle is scaled before the loop is appended, so the hatch is evaluated on
            // the scaled boundary.
            milania.c_psm_functions.acadnet_Primitive_Scale_Ent(ref plineEnt, mas);
              
            ObjectId[] ar = { id1 };
            ObjectIdCollection ids = new ObjectIdCollection(ar);
            milania.c_psm_functions.acadnet_Hath_LoopsObj(ref hatch, ids);
        

            ts.Commit();
        }
    }
      /// <summary>
      /// Scales a database-resident entity about the origin inside its own transaction; for
      /// example, val 2 moves (4,1) to (8,2).
      /// </summary>
      public static void acadnet_Primitive_Scale_Ent(ref Entity ent, double val)
    {
        // A factor of 1 changes nothing, and 0 would collapse the entity to a point, so both
        // return at once.
        if (val == 1.0 || val == 0.0)
            return;
    Database db = ent.Database;      

       using (Transaction ts = db.TransactionManager.StartTransaction())
       {
       ent.UpgradeOpen();
            //1  центр масштабирования
       Point3d pntBase = new Point3d(0,0,0);
            //  матрица трансформации
       Matrix3d mScale = Matrix3d.Scaling(val, pntBase);
       ent.TransformBy(mScale);
       ts.Commit();
       }                        
    }

     /// <summary>
     /// Same as the three-argument overload, but the loop type is fixed to Default.
     /// </summary>
     public static void acadnet_Hath_LoopsObj(ref Hatch entH,
                                         ObjectIdCollection IDColl_Inner)                                                                                            
    {
        entH.UpgradeOpen();
        entH.Associative = true;//это устанавливаем через диалоговое окно
        if (IDColl_Inner != null)
        {
            entH.AppendLoop(HatchLoopTypes.Default, IDColl_Inner);
            entH.EvaluateHatch(true);
        }
    }
   public static Document acadnet_Document_Add(string NameTemplate_OUT)
    {
        DocumentCollection docs = Application.DocumentManager;
        return null;
    }
	/// <summary>
	/// Swaps two integers without a temporary: a=3, b=5 gives a=8, then b=3, then a=5. It always
	/// returns 0.
	/// </summary>
	public static int SwapInt(ref int a, ref int b)
    {
        a = a + b;
        b = a - b;
        a = a - b;

        return 0;
    }
	/// <summary>
	/// Revolves the outer profile about the line from the axis curve's start point to its end
	/// point, and subtracts a second solid revolved from the inner profile. The angles go to
	/// CreateRevolvedSolid in radians.
	/// </summary>
	public static Entity RevolveAroundAxis(ObjectId idProf, ObjectId idAxis, ObjectId idProf_in, Database db, double Ang, double StartAng, byte alpha)
    {
        Entity mas;
        using (Transaction ts = db.TransactionManager.StartTransaction())
        {
            // получаем обьекты транзакции
            Entity profileR = (Entity)ts.GetObject(idProf, OpenMode.ForRead /*только чтение*/) /*каст в сущность*/;
            Curve axisCurve = (Curve)ts.GetObject(idAxis, OpenMode.ForRead);

            RevolveOptionsBuilder optRevo = new RevolveOptionsBuilder();
            optRevo.CloseToAxis = false;
            optRevo.DraftAngle = 0;
            optRevo.TwistAngle = 0;

            Solid3d s3d1 = new Solid3d();
            Solid3d s3d2 = new Solid3d();
            // The axis direction is the end point minus the start point, so a curved axis is
            // treated as the straight chord between its ends.
            Vector3d vector = axisCurve.EndPoint.GetAsVector() - axisCurve.StartPoint.GetAsVector();
            s3d1.CreateRevolvedSolid(profileR, axisCurve.StartPoint,
                                     vector, Ang,
                                     StartAng, optRevo.ToRevolveOptions());
            // Any failure while revolving or subtracting the inner profile is swallowed, and the
            // outer solid is returned without a hole.
            try
            {
            Entity profile_In  = (Entity)ts.GetObject(idProf_in, OpenMode.ForRead);
            s3d2.CreateRevolvedSolid(profile_In, axisCurve.StartPoint,
                                     vector, Ang,
                                     StartAng, optRevo.ToRevolveOptions());
            s3d1.BooleanOperation(BooleanOperationType.BoolSubtract,s3d2);
            }
            catch {}
            if (alpha != 0) s3d1.Transparency = new Transparency(alpha);
            ts.Commit();
            // The solid is not appended to the database; the caller owns it and must add it.
            mas = s3d1;
        }
        return mas;
    }
 /// <summary>
 /// Sweeps the profile along the path with the profile aligned to the path; the result is not in
 /// any database.
 /// </summary>
 public static Solid3d Solid_sweep1(Entity sweepEnt, Curve pathEnt)
    {
            SweepOptionsBuilder optBuilder = new SweepOptionsBuilder();
            optBuilder.Align = SweepOptionsAlignOption.AlignSweepEntityToPath;
            Solid3d s2d = new Solid3d();
            s2d.CreateSweptSolid(sweepEnt, pathEnt, optBuilder.ToSweepOptions());
            return s2d;
    }
	/// <summary>
	/// Builds one solid segment between p1 and p2 from an outer profile (aOut, bIn) and an inner
	/// profile set by w. When IsFull is false, the inner profile is cut out of the outer one.
	/// </summary>
	public static void Add_Body(double aOut, double bIn, double w, int color, Point3d p1, Point3d p2, bool IsFull, bool IsRect, bool IsGorlCover = false)
    {
        Document doc = Application.DocumentManager.MdiActiveDocument;
        if (doc == null) return;

        /* ------------------------------------------------------------- */

        // нарисовать 3d полилинию
        ObjectId id_3Dpline = new ObjectId();
        Point3d[] vertxsF = new Point3d[] { p1, p2 };
        double len_plineFix = 0.0;

        // A two-point 3D polyline from p1 to p2 becomes the sweep path.
        fnc.acadnet_primitive_Create3dPolyline(doc.Database, ref vertxsF, out len_plineFix,out id_3Dpline);


        
        // нарисовать вырез или крышка


        /* ------------------------------------------------------------- */

        //  Покрытие

        Entity entPl = null;
           //  Крышка
            Entity tempCover = null;

        // Rectangular sections use an aOut by bIn outer profile. The inner profile is either a
        // circle of diameter w (neck cover) or a rectangle shrunk by w on each side.
        if (IsRect)
        {
            entPl = milevo.psm_cmd.CreateRect(p1.X, p1.Y, aOut, bIn);
            if (IsGorlCover)
            {
                // In the round branch w is a wall thickness: aOut 1.0 and w 0.1 give an outer
                // radius of 0.5 and an inner radius of 0.4.
                tempCover = new Circle(new Point3d(0, 0, 0), Vector3d.ZAxis, w / 2);
            }
            else
            {
                tempCover = milevo.psm_cmd.CreateRect(p1.X, p1.Y, aOut - w, bIn - w);
            }

        }

        else
        {
            // Покрытие
            entPl = new Circle(new Point3d(0, 0, 0), Vector3d.ZAxis, aOut / 2);
            // Крышка
            tempCover = new Circle(new Point3d(0, 0, 0), Vector3d.ZAxis, aOut / 2 - w);
        }

        // Both profiles must be in the database before Solid_Sweep, which fetches them by
        // ObjectId; isIn receives !IsFull, and transparency is set to 150.
        ObjectId id_plMass = milevo.acad_Func.add_Ent(entPl);  ObjectId id_cover = milevo.acad_Func.add_Ent(tempCover);
        /* ------------------------------------------------------------- */
        // создание 3 d элемента путем заметания

        Solid3d spid = Solid_Sweep(id_plMass, id_3Dpline, id_cover, doc.Database, !IsFull, 150, vertxsF[0], vertxsF[1]);

        spid.ColorIndex = color;
        milevo.acad_Func.add_Ent(spid);

        // Only the two profile entities are deleted afterwards; the new solid is added to the
        // drawing.
        milevo.acad_Func.delete_EntById(id_plMass);
        milevo.acad_Func.delete_EntById(id_cover);
    }

    /// <summary>
    /// Returns false as soon as either pick fails; otherwise it builds the well and returns true.
    /// </summary>
    public static bool COMM_EXIST_DRAW_COL()
    {
        // найти  выносной круг - отметка и ID
        Entity outCircle = null;
        bool room = false;
        // The first pick gives the cover, whose centre sets the well's XY position.
        milevo.acad_Func.get_ent("Укажите крышку колодца", out room, out outCircle);
        if (!room) return false;
        // найти   номер колодца
        Entity numberG = null;
        bool room2 = false;
        milevo.acad_Func.get_ent("Укажите номер колодца", out room2, out numberG);
        if (!room2) return false;
        Point3d posG = milevo.acad_Func.get_ent_center(outCircle);
        // прочитать данные
        psm_connamds_F psm_2_0 = new psm_connamds_F();
        // The node data comes from the number entity that was picked second.
        psm_data_panshet.Net_Node nnode = psm_2_0.read_Exist_Net_GetXdata(numberG);
        // задать смещение  - и - построить 

        comm_3d_exitst_well(nnode, posG);
        
        return true;
    }

    /// <summary>
    /// Stacks the well parts vertically at one XY point, using the node's two heights and the
    /// ground height under the point.
    /// </summary>
    public static void comm_3d_exitst_well(psm_data_panshet.Net_Node n, Point3d pos)
    {    // определить  ось-»

        if (n == null) return;


        
        // Ground heights come from the shared triangle surface; without it, or without a height at
        // this point, nothing is drawn.
        arrPikets Treangles = obmevel.psm_knl.psm_Global.psm_Vars.Treangles;
        if (Treangles == null) { MessageBox.Show("Ошибка 104 Отметка земли не получена."); return; }
        piket btemp = milevo.acad_Func.Get_H_By_Pnt(new piket(pos.X, pos.Y, null, null), Treangles);
        
        if (btemp == null) { MessageBox.Show("Отметка земли не получена."); return; }
        if (btemp.H1 == null) { MessageBox.Show("Отметка земли не получена."); return; }

        // Points 0 and 1 are 0.16 below and at h1, points 2 and 3 are 0.16 below and at h2, and
        // point 4 is the ground height. The segments link consecutive points.
        Point3d[] posArr = {new Point3d(pos.X, pos.Y, n.h1.H - 0.16),
                            new Point3d(pos.X, pos.Y, n.h1.H),
                            new Point3d(pos.X, pos.Y, n.h2.H - 0.16),
                            new Point3d(pos.X, pos.Y, n.h2.H),
                            new Point3d(pos.X, pos.Y, btemp.H1.H)};


        // A zero sec.y means a round well and a non-zero one means a rectangular well. Either way
        // the first segment is solid, the next two are hollow, and a hollow round foundation of
        // diameter 0.7 runs from h2 to the ground.
        if ( n.sec.y == 0 ) 
        {
            // труба
            Add_Body(n.sec.x + 0.1, 0, 0.10, 7, posArr[0], posArr[1], true, false);
            // горловина
            Add_Body(n.sec.x, 0, 0.10, 7, posArr[1], posArr[2], false, false);
            // тулово
            Add_Body(n.sec.x, n.sec.x - 0.35, 0.10, 7, posArr[2], posArr[3], false, false);
        }
        else
        {
            // труба
            Add_Body(n.sec.x + 0.1, n.sec.y + 0.1, 0.10, 7, posArr[0], posArr[1], true, true);
            // горловина
            Add_Body(n.sec.x, n.sec.y, 0.10, 7, posArr[1], posArr[2], false, true);
            // тулово
            Add_Body(n.sec.x, n.sec.y, 0.7, 7, posArr[2], posArr[3], false, true, true);
        }
        // фундамент
        Add_Body( 0.7, 0,0.10,7, posArr[3], posArr[4], false, false);
    }
    /// <summary>
    /// Looks up the ground height on the existing surface and on the red surface, and returns a
    /// picket carrying both at the same XY.
    /// </summary>
    public static piket Get_Zem_From_Pnt(piket pnt) 
        {
        arrPikets Treangles = obmevel.psm_knl.psm_Global.psm_Vars.Treangles;
        arrPikets RedTreangles = obmevel.psm_knl.psm_Global.psm_Vars.RedTreangles;
        piket zem = milevo.acad_Func.Get_H_By_Pnt(pnt, Treangles);
        descrH d = null;
        descrH d2 = null;
        // If the existing surface has no height here, d stays null.
        if (zem != null) d = new descrH(zem.H1.H, "не определен");
        piket zemR = milevo.acad_Func.Get_H_By_Pnt(pnt, RedTreangles);
        // When the red surface has no height, the existing height is used for both.
        if ( zemR != null)   d2 = new descrH(zemR.H1.H, "не определен");
        else d2 = d;
        return new piket(pnt.x, pnt.y, d, d2);
        }

    /// <summary>
    /// Moves pbase by |w| at right angles to the direction from the axis's base to axe: positive w
    /// turns left and negative w turns right.
    /// </summary>
    public static piket offsetXY( piket pbase, piket axe,double w)
    {
        int rotate = (w < 0) ? -1 : 1;
        // For base (0,0) and axe (1,0), ang is 0; w=2 gives ang1 π/2 and the point pbase+(0,2),
        // while w=-2 gives pbase+(0,-2).
        var ang = Math.Atan2(axe.y - axe.GetBase().y, axe.x - axe.GetBase().x);
        var ang1 = ang + rotate * Math.PI / 2.0;
        return new piket(pbase.x + Math.Abs(w) * Math.Cos(ang1),
                         pbase.y + Math.Abs(w) * Math.Sin(ang1));
    }
  /// <summary>
  /// Builds each pipe of an existing network as a thin hollow tube along the network's axis. Pipes
  /// are laid out in layers, and each layer is raised above the previous one.
  /// </summary>
  public static void comm_3d_exitst_network(obmevel.psm_knl.psm_Kernel.Communic existmodel)
  {
    Document doc = Application.DocumentManager.MdiActiveDocument;
    if (doc == null) return;



    // Only pipe networks with section data and pipe layers are drawn; anything else returns
    // without a change.
    if (existmodel.isTruba && existmodel.SecExist != null && existmodel.SecExist.RecTrubs != null)
    {
      // Это затронет только колодцы
      double well_h = existmodel.SecExist.SecH() / 1000;

      // тековое смещение по Z (для колодца это смещение по Z фактически, хотя для трубы т.д.
      // сколько уже набрали
      double CurOffset_Z = 0;

      // CurOffset_Z collects the height of the layers already placed, so each later layer sits
      // higher.
      foreach (TrbString tstr in existmodel.SecExist.RecTrubs)
      {
        double tstr_H_d = tstr.MaxD() / 1000;

        piket pntmin = null;
        piket pntend = null;

        piket pn1 = existmodel.AXE;
        piket pn2 = existmodel.AXE.GetBase();
        // A non-zero _Zal means heights are taken as depth below the ground at both axis ends. A
        // failed lookup leaves the end points null, and the layer's pipes are skipped.
        if (existmodel._Zal != 0)
        {
          try
          {
            pntmin = Get_Zem_From_Pnt(pn1);
            pntend = Get_Zem_From_Pnt(pn2);
          }
          catch { }

        }

        int XTrbsPos = 0;
        // труб в слое 
        foreach (PipePos truba in tstr.trubs)
        {
          // Each pipe is shifted sideways from the axis by its position within the layer, and both
          // ends are shifted by the same amount.
          double dXOffset = tstr.Offset_AxeX(XTrbsPos, 0);
          piket pp = offsetXY(pn1, existmodel.AXE, dXOffset);
          piket pp_2 = offsetXY(pn2, existmodel.AXE, dXOffset);

          // The diameter is divided by 2000 to give a radius on the 1/1000 scale used for the
          // other section sizes.
          double ClRad = truba.diam / 2000;

          if (ClRad > 0 && (existmodel._Zal == 0 || (pntmin != null && pntend != null)))
          {
            // Z отметки трубы
            double Z1 = 0;
            double Z2 = 0;


            double _ZD = existmodel._Zal;
            if (existmodel._Zal != 0)
            {
              // The centreline height is the ground minus _Zal minus the well height, plus the
              // lower layers, plus the radius. Ground 100, _Zal 1.5, well_h 0.2, no lower layers
              // and diameter 300 give 100-1.5-0.2+0+0.15 = 98.45.
              if (pntmin.H1 != null) Z1 = pntmin.H1.H - _ZD - well_h + CurOffset_Z + ClRad;
              // Reached only when _Zal is non-zero, where pntmin and pntend came from
              // Get_Zem_From_Pnt; if that call threw, the catch left them null and the pipe is
              // skipped.
              if (pntend.H1 != null) Z2 = pntend.H1.H - _ZD - well_h + CurOffset_Z + ClRad;
              // For sEXIST_D status the second surface height replaces the first wherever it is
              // present.
              if (existmodel.CStatus == obmevel.psm_knl.psm_constants.CStatus.sEXIST_D)
              {
                if (pntmin.H2 != null) Z1 = pntmin.H2.H - _ZD - well_h + CurOffset_Z + ClRad;
                if (pntend.H2 != null) Z2 = pntend.H2.H - _ZD - well_h + CurOffset_Z + ClRad;
              }
            }
            else
            {
              // With no depth, the heights stored on the axis pickets set the pipe bottom, and the
              // radius is added to reach the centreline.
              Z1 = existmodel.AXE.H1.H + ClRad;
              Z2 = existmodel.AXE.GetBase().H1.H + ClRad;
            }



            Point3d[] posArr = {new Point3d(pp.x, pp.y, Z1),
                            new Point3d(pp_2.x, pp_2.y, Z2) };


            ObjectId id_3Dpline = new ObjectId();
            double len_plineFix = 0.0;
            fnc.acadnet_primitive_Create3dPolyline(doc.Database, ref posArr, out len_plineFix, out id_3Dpline);

            double dxd = 0.01;
            Point3d pp1 = new Point3d(0,0,0);
            Vector3d nn = Vector3d.ZAxis;
            Circle cnturTr = new Circle(pp1, nn, ClRad);
            // The inner circle is 0.01 smaller in radius, so the swept tube has a wall 0.01 thick.
            Circle cnturTr2 = new Circle(pp1, nn, ClRad - dxd);

            ObjectId id_plMass = milevo.acad_Func.add_Ent(cnturTr);
            ObjectId id_cover = milevo.acad_Func.add_Ent(cnturTr2);
            Solid3d spid = Solid_Sweep(id_plMass, id_3Dpline, id_cover, doc.Database, true, 150, posArr[0], posArr[1]);
            Entity exOb = null;
            // The sweep takes the colour of the axis entity found by handle. If that lookup fails,
            // it uses the network's acadColor index.
            try { milevo.acad_Func.get_obj_ByHandle(existmodel.AXE.ID, doc, ref exOb); }
            catch { }
            if (exOb != null) spid.Color = exOb.Color;
            else spid.ColorIndex = existmodel.acadColor;      
            milevo.acad_Func.add_Ent(spid);
            milevo.acad_Func.delete_EntById(id_plMass);
            milevo.acad_Func.delete_EntById(id_cover);
            }
          XTrbsPos++;
        }
        // The next layer rises by this layer's largest diameter plus its gap h, both divided by
        // 1000; for example, 300 and 100 add 0.4.
        CurOffset_Z = CurOffset_Z + tstr_H_d + ((double)(tstr.h) / 1000);
      }
    }
  }

    /* стандартный метод заметания путь -  эталон*/
    /* -------------------------------------------------------------*/
	public static Solid3d Solid_Sweep(ObjectId idProf, ObjectId idAxis, ObjectId idProf_In, Database db, bool isIn, byte alpha, Point3d pp1, Point3d pp2, double offset1=0, double offset2=0)
    {
        // Sweeps the outer profile along the axis curve and, when isIn is set, subtracts the same
        // sweep of the inner profile. The returned solid is not appended, and the callers add it
        // through add_Ent.
        using ( Transaction ts = db.TransactionManager.StartTransaction())
        {
            // получаем обьекты транзакции
            Entity profile = ts.GetObject(idProf, OpenMode.ForRead) as Entity /*каст в сущность*/;
            Curve courve = ts.GetObject(idAxis, OpenMode.ForRead) as Curve;

            SweepOptionsBuilder optBuilder = new SweepOptionsBuilder();
            optBuilder.Align = SweepOptionsAlignOption.AlignSweepEntityToPath;

            Solid3d solid3d = new Solid3d();
            solid3d.CreateSweptSolid(profile, courve, optBuilder.ToSweepOptions());

            // The inner solid shares the path and options with the outer one, so the wall
            // thickness stays constant along the whole path.
            if (isIn)
            {
                // собственно то  же самое для внутреннего т.е. колодец
                Entity profile2 = ts.GetObject(idProf_In, OpenMode.ForRead) as Entity /*каст в сущность*/;
                Solid3d solid3d2 = new Solid3d();
                solid3d2.CreateSweptSolid(profile2, courve, optBuilder.ToSweepOptions());
                solid3d.BooleanOperation(BooleanOperationType.BoolSubtract, solid3d2);
            }


            if (alpha != 0) solid3d.Transparency = new Transparency(alpha);
            ts.Commit();
            return solid3d;
        }
    }

        
	/// <summary>
	/// Scales the line by SetLen divided by its current length about BasePnt, so a base at one end
	/// keeps that end fixed. The line must be open for write.
	/// </summary>
	public static void acadnet_line_SetLen(ref Line Ln, double SetLen, Point3d BasePnt)
    {
        // For example, a length of 4 and a SetLen of 6 give k = 1.5.
        double k = SetLen / Ln.Length;
        Matrix3d trans = Matrix3d.Scaling(k, BasePnt);
        Ln.TransformBy(trans);
    }
	/// <summary>
	/// Scales an entity about the centre of its bounding box inside a new transaction.
	/// </summary>
	public static void acadnet_primitive_3dScale_ByEnt(ObjectId id, double scaleVal,  Database db)
    {
          using (Transaction ts = db.TransactionManager.StartTransaction())
          {
            Entity ent = (Entity)ts.GetObject(id, OpenMode.ForWrite);//вытащили переменную в транзакцию
            if (ent != null)
            {
            try
            {
            // If no centre can be found, .Value throws, the catch swallows it, and the entity is
            // left unscaled.
            Point3d? mCenter = acadnet_primitive_get3dCenter(ent);
            Point3d scalepoint_Produce = mCenter.Value;
  		    Matrix3d xform = Matrix3d.Scaling(scaleVal, mCenter.Value);
   		    ent.TransformBy(xform);
                   }
                catch {}
            // The commit happens only when the entity was found; otherwise the transaction ends
            // without a commit.
            ts.Commit();
            }
          }
    }
	/// <summary>
	/// Returns the midpoint of the entity's geometric extents, or null when the extents cannot be
	/// read.
	/// </summary>
	public static Point3d? acadnet_primitive_get3dCenter(Entity ent)
    {
        try
        {
         Extents3d ext = ent.GeometricExtents;
       
        double dx = (ext.MaxPoint.X - ext.MinPoint.X) / 2;
        double dy = (ext.MaxPoint.Y - ext.MinPoint.Y) / 2;
        double dz = (ext.MaxPoint.Z - ext.MinPoint.Z) / 2;
        // For example, min (0,0,0) and max (4,2,6) give the centre (2,1,3).
        Point3d centr = new Point3d(ext.MinPoint.X + dx,ext.MinPoint.Y + dy,ext.MinPoint.Z + dz);  

        return centr;
        }
        catch { return null; }
    }
}
}
