/*
 * Builds a 3D cover as an AutoCAD block from ear solids, an optional letter label or grid, a base
 * body and an ornament. sborka clears the shared imgs list. AddUho, the letter switch or
 * create_cover_resh, and AddOrnament_image then append clones to that list, and sborka turns it
 * into one block named by SelectNameBlk. Costly geometry is built once and cached in static fields
 * (the letter blocks, Ushko, bBody, vds_resh, Ornams), and later calls only clone it. Anything the
 * public helpers add to imgs outside sborka is dropped by the next sborka call.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;
using System.Collections.Generic;

namespace milania
{
    internal static class cyteria_cover
    {
        private const string BASENAME = "CYTERIA_3D_COVER_";
        private static readonly string BASENAME_LIT = BASENAME + "LITERA_";
        private static readonly string BASENAME_IMG = "IMG_";
        private static readonly string BLKNAMEU = BASENAME + "USHKO_";
        private static readonly string BLKNAME_BASE = BASENAME + "BASE_ELEM_";
        private static readonly string BLKNAME_RH = BASENAME + "RESH_DK_";
        /// <summary>
        /// An ornament code indexes this array both for block names and for the cached ornaments,
        /// so valid codes are 0 to 4; a larger or negative code throws IndexOutOfRangeException in
        /// SelectNameBlk.
        /// </summary>
        private static readonly string[] NamesOrnamet = {
BASENAME_IMG + "RESH", BASENAME_IMG + "WAVE", BASENAME_IMG + "RND2", BASENAME_IMG + "_SAN", BASENAME_IMG + "SMLT"
        };
        /// <summary>
        /// Cache filled once by AddOrnament_image with codes 1, 2 and 3 in that order, so the entry
        /// for code n sits at index n - 1.
        /// </summary>
        private static List<OrnamentImage> Ornams = new List<OrnamentImage>();

        private const double h = 5; //высота фрагментов
        private const double hLuk = 10; //высота тороида
        private const double rLuk = 300;
        private const double rmin = 293; //радиус внутренней границы тороида
        /// <summary>
        /// Radii of the central ring of the base; rcnt1 is also the radius of the hole cut in the
        /// wave ornament and of the grid's cap.
        /// </summary>
        private const double rcnt1 = 100;
        private const double rcnt2 = 92;

        //тип операции булевых объемов
        private const BooleanOperationType plus3d = BooleanOperationType.BoolUnite;
        private const BooleanOperationType minus3d = BooleanOperationType.BoolSubtract;
        /// <summary>
        /// Grid block, built on the first create_cover_resh call and cloned afterwards.
        /// </summary>
        private static BlockReference vds_resh;
        private static Point3d p0 = Point3d.Origin;
        /// <summary>
        /// Base block, built lazily by Add_cover_base and then only cloned.
        /// </summary>
        private static BlockReference bBody = null;
        /// <summary>
        /// Each letter is turned into 3D text of height h once, at type initialization, and kept as
        /// its own block; sborka adds clones of it.
        /// </summary>
        private static BlockReference Rus__D = cyteria_alphavit.ToBlkRef(cyteria_alphavit.Text3d("Д", h), BASENAME_LIT + "__D");

        private static BlockReference Rus__V = cyteria_alphavit.ToBlkRef(cyteria_alphavit.Text3d("В", h), BASENAME_LIT + "__V");

        private static BlockReference Rus_TS = cyteria_alphavit.ToBlkRef(cyteria_alphavit.Text3d("ТС", h), BASENAME_LIT + "_TS");

        private static BlockReference RusGTS = cyteria_alphavit.ToBlkRef(cyteria_alphavit.Text3d("ГТС", h), BASENAME_LIT + "GTS");

        private static BlockReference Rus__K = cyteria_alphavit.ToBlkRef(
                             cyteria_alphavit.Text3d("К", h), BASENAME_LIT + "__K");
        /// <summary>
        /// Static fields initialize in textual order, so Ushko is still null while this CreateUshko
        /// call runs and the ear solid gets built: height 2*h = 10, lowered by h = 5 along Z.
        /// </summary>
        private static BlockReference Ushko = CreateUshko(h * 2, -h);

        /// <summary>
        /// Shared accumulator of the entities for the block sborka is assembling; every helper
        /// appends here and only sborka turns it into a block.
        /// </summary>
        private static List<Entity> imgs = new List<Entity>();

        public static BlockReference sborka(
           string litera, int Cnt, int CodeOrmanetImage, int pet)
        {

            // The list keeps entries from the previous assembly, so it must be emptied before any
            // part is added.
            imgs.Clear();
            // Upper-casing lets lowercase input such as "д" match the cases below and
            // SelectNameBlk.
            litera = litera.ToUpper();
            AddUho(Cnt, pet);

            

            // A litera not listed below adds no label, and the block name then gets the "__" code.
            switch (litera)
            {
                case "Д":
                    imgs.Add(Rus__D.Clone() as Entity);
                    break;
                case "В":
                    imgs.Add(Rus__V.Clone() as Entity);
                    break;
                case "ТС":
                    imgs.Add(Rus_TS.Clone() as Entity);
                    break;
                case "ГТС":
                    imgs.Add(RusGTS.Clone() as Entity);
                    break;
                case "К":
                    imgs.Add(Rus__K.Clone() as Entity);
                    break;

                // create_cover_resh also pushes a raised clone of the "Д" letter into imgs itself,
                // so this case yields both the grid and the letter.
                case "РЕШ": //решетка
                    imgs.Add(create_cover_resh(Cnt));
                    break;
            }
            AddOrnament_image(CodeOrmanetImage);
           

            // All collected entities become one block inserted at the origin; for example, "В"
            // with Cnt 2, ornament 1 and pet 0 gives CYTERIA_3D_COVER_VDP_IMG_WAVE_UHO_2_PETL_0.
            return acad_lib.CREATE_BLOCK_ELEMENTS(imgs.ToArray(),
                                   SelectNameBlk(litera, Cnt, CodeOrmanetImage, pet), p0);
        }
        /// <summary>
        /// Maps the litera to a short code, checked by plain equality against the upper-cased
        /// string, then appends the ornament name, the ear count and pet. "Д" and "РЕШ" both map to
        /// DRN_, so they differ only in the ornament, ear and pet parts.
        /// </summary>
        private static string SelectNameBlk(string s, int Cnt, int codeOrn, int pet)
        {
            string code = "__";
            if (s == "К")
                code = "K1_";
            if (s == "ДК") 
                code = "K2_";
            if (s == "ТС")
                code = "TPS_";
            if (s == "РЕШ")
                code = "DRN_";
            if (s == "ГТС")
                code = "GTS_";
            if (s == "Д")
                code = "DRN_";
            if (s == "В")
                code = "VDP_";


            return
                BASENAME + code + NamesOrnamet[codeOrn] +
                 "_UHO_" + Cnt.ToString() + "_PETL_" + pet.ToString();
        }

        /// <summary>
        /// Builds the base once as a block: the central ring (rcnt1/rcnt2), the outer ring
        /// (rLuk/rmin) and a disc of radius rLuk. Every call appends one clone of it to imgs.
        /// </summary>
        public static void Add_cover_base()
        {
            if (bBody == null)
            {
                Solid3d dBase = acad_lib.CreateRing(rcnt1, rcnt2, hLuk);
                dBase.BooleanOperation(BooleanOperationType.BoolUnite,
                    acad_lib.CreateRing(rcnt1, rcnt2, hLuk));
                dBase.BooleanOperation(BooleanOperationType.BoolUnite,
                    acad_lib.CreateRing(rLuk, rmin, hLuk));
                Solid3d frust = new Solid3d();
                frust.CreateFrustum(hLuk, rLuk, rLuk, rLuk);
                // The disc is moved down by 3/4 of hLuk, that is 7.5 units, so it lies mostly
                // below the rings it is united with.
                frust.TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, -hLuk * 3 / 4)));
                dBase.BooleanOperation(BooleanOperationType.BoolUnite, frust);
           

                Entity[] elements = new Entity[] { dBase };
                bBody = acad_lib.CREATE_BLOCK_ELEMENTS(elements, BLKNAME_BASE, p0);
            }
            imgs.Add(bBody.Clone() as BlockReference);
        }
        /// <summary>
        /// Adds uhi ear clones turned in quarter steps: 1 ear at 0; 2 ears at 0 and π, because the
        /// second skips to step 2; 3 ears at 0, π/2, π; 4 ears at every quarter. Zero or a negative
        /// count adds none.
        /// </summary>
        private static void AddUho(int uhi, int pet)
        {
            for (int i = 0; i < uhi; i++)
            {
                BlockReference buho = Ushko.Clone() as BlockReference;
                int s = i;
                if (uhi == 2 && i == 1)
                    s = i + 1;
                buho.Rotation = s * System.Math.PI / 2;
                imgs.Add(buho);
                // With a single ear and pet == 1, one more ear clone is added, stretched twice
                // along X.
                if(uhi==1 && pet==1)
                {
                    BlockReference buho2 = Ushko.Clone() as BlockReference;
                    buho2.ScaleFactors = new Scale3d(2, 1, 1);
                    buho.Rotation = System.Math.PI;
                    imgs.Add(buho2);
                }
            }
        }
        /// <summary>
        /// Sweeps the ear profile to height h and shifts the solid so its X/Y minimum matches the
        /// profile's, moving it movZ along Z. Once Ushko exists the parameters are ignored and a
        /// clone is returned.
        /// </summary>
        public static BlockReference CreateUshko(double h, double movZ = 0)
        {
            if (Ushko==null)
            {
                double[] uho ={
            -32.5, -333.75, 0,
            -32.5, -311.737813113013, 0.288598993975506,
            -41.7266491681601, -297.083972555231, 0.0694265399235082,
            41.7266491681603, -297.083972555231, 0.288598993975522,
            32.5, -311.737813113013, 0,
            32.5, -333.75, -0.414213562373095,
            16.25, -350.0, 0,
            -16.25, -350.0, -0.414213562373095};
                //образующий контур в плоскости xOy
                Polyline profile = acad_lib.createfromArr(uho);
                Solid3d u = acad_lib.Sweep(h, profile);
                Extents3d pExt = profile.GeometricExtents;
                Extents3d uExt=u.GeometricExtents;
                // Sweep may place the solid away from the profile; subtracting minimum corners
                // realigns it in X/Y while Z gets only movZ.
                Vector3d vect = new Vector3d(pExt.MinPoint.X - uExt.MinPoint.X, pExt.MinPoint.Y - uExt.MinPoint.Y, movZ);
                u.TransformBy(Matrix3d.Displacement(vect));
                Entity[] elements = new Entity[] { u };
                return acad_lib.CREATE_BLOCK_ELEMENTS(elements, BLKNAMEU, Point3d.Origin);
            }else
                return Ushko.Clone() as BlockReference;
        }

        /// <summary>
        /// Adds the ornament for a positive code to Ornams unless an entry with that block name is
        /// already there; code 0 and negative codes are ignored.
        /// </summary>
        public static void initImage(int code)
        {
            if (code > 0)
            {
                string name = NamesOrnamet[code];
                OrnamentImage oi = Ornams.Find(x => x.nameBlk == name);
                if (oi == null)
                {
                    Ornams.Add(new OrnamentImage(CreateOrnanet(code), name));
                }
            }
        }

        /// <summary>
        /// Only codes 1 to 3 produce geometry; any other code returns null. Code 1 uses a band
        /// length of h*120 = 600.
        /// </summary>
        public static Entity[] CreateOrnanet(int code)
        {
            if (code == 1) return new Entity[] { create_cover_ornament_volna(h*120, h) };
            if (code == 2) return create_cover_ornament_2(h, code).ToArray();
            if (code == 3) return create_cover_ornament_sun(h, code).ToArray();
            return null;
        }

        /// <summary>
        /// Code 0 adds neither base nor ornament. Any other code adds the base first, fills the
        /// ornament cache on first use, then adds the chosen ornament.
        /// </summary>
        public static void AddOrnament_image(int code)
        {
            if (code == 0) return;
            Add_cover_base();
            if (Ornams.Count == 0)
            {
                // Filling in the order 1, 2, 3 is what makes Ornams[code - 1] in AddSelectOrnament
                // hit the matching ornament.
                for (int code1 = 1; code1 < 4; code1++)
                    initImage(code1);
            }
            AddSelectOrnament(code);
        }
        public static void AddSelectOrnament(int code)
        {

            try
            {
                // Code 4 or a negative code indexes outside the three cached entries; the
                // exception is swallowed by the empty catch, so only the base gets added.
                OrnamentImage oi = Ornams[code - 1];
                List<Entity> edecs = new List<Entity>();
                foreach( Entity e in oi.elems)
                {
                    edecs.Add(e.Clone() as Entity);
                }
                // Fresh clones of the cached solids go into a new block named after the ornament,
                // which is appended to imgs.
                imgs.Add(acad_lib.CREATE_BLOCK_ELEMENTS(edecs.ToArray(), oi.nameBlk, p0));
            }
            catch { }
        }
        /// <summary>
        /// Волнистый орнамент с перьями
        /// </summary>
        /// <param name="h">высота по оси z</param>
        /// <returns>3d волновой орнамент</returns>
        public static Solid3d create_cover_ornament_volna(double d, double h)
        {
            double dx = 0, dy = 0;
            double rg = 282.5;
            // With d = 600 the spacing dl is about 54.5, and the band spans roughly ±6·dl around
            // the origin.
            double dl = d / 11;//distance_beetwen_wave;
            double x = -6 * dl;
            //дабы не заморачиваться с вычислением габарита всех фрагментов, создаем 
            //эталонный фрагмент (у него считаем габарит по у)
            Solid3d e = create_cover_fragment_wave(h, ref dy);

            //1. Создаем из нескольких эталонных фрагментов орнамент в полосу 
            Solid3d ornament = null;
            // x is advanced before each copy, so fragments start at -5·dl and continue up to about
            // 6·dl; each is a clone of the one reference fragment moved along X.
            while (x < 6 * dl)
            {
                x += dl;
                //дабы не заморачиваться с боль-шим кол-вом транформаций (тормозят)
                // копируем новый блок, перемещаем его, добавляем в полосу орнмнта
                Solid3d copyFragment = e.Clone() as Solid3d;
                // dx stays 0, so the copies move only along X.
                copyFragment.TransformBy(Matrix3d.Displacement(new Vector3d(x, dx, dx)));
                if (ornament == null)
                    ornament = copyFragment;
                else
                {
                    ornament.BooleanOperation(BooleanOperationType.BoolUnite, copyFragment);
                }
            }
            //2. Дублируем полосу орнамента вверх-низ 
            double[] nd = { dy, -dy, -dy * 2 };
            
            // Each pass clones the whole current ornament, so it grows: rows {0} → {0, dy} → {-dy,
            // 0, dy} → {-3dy … dy}, five bands after the three shifts.
            for(int i=0;i<nd.Length;i++)
            {
                Solid3d copyO = ornament.Clone() as Solid3d;
                copyO.TransformBy(Matrix3d.Displacement(new Vector3d(dx, nd[i], dx)));
                ornament.BooleanOperation(BooleanOperationType.BoolUnite, copyO);
            }
            //3. Обрезаем орнамент кольцом по внешней границе
            Extents3d aExt = ornament.GeometricExtents;
            // The larger side of the ornament's extents gives a ring bound wide enough to cover
            // the whole band outside radius rg = 282.5.
            double dmax = Math.Max(aExt.MaxPoint.X - aExt.MinPoint.X,
                aExt.MaxPoint.Y - aExt.MinPoint.Y);
            Solid3d rk = acad_lib.CreateRing(dmax, rg, 3 * h);
            if (rk != null)
                ornament.BooleanOperation(minus3d, rk);
            //4.  Отверстие в орнаменте для установки тарели ДК
            Solid3d hole = new Solid3d();
            // The cylinder has radius rcnt1 = 100 and height 3*h, enough to cut through the 5-unit
            // ornament at the centre.
            hole.CreateFrustum(3 * h, rcnt1, rcnt1, rcnt1);
            ornament.BooleanOperation(minus3d, hole);
            return ornament;
        }
        /// <summary>
        /// Фрагмент волнового орнамента (один цикл) 
        /// </summary>
        /// <param name="h">высота</param>
        /// <param name="dy">габарит по У</param>
        public static Solid3d create_cover_fragment_wave(
                                      double h, ref double dy)
        {
            double[] arr = {                4.594046336676, 41.690544647969,
-0.0987258730624113, 0.846706639753506,22.8970155622864, 0 ,
-15.6230855142275,-16.7603530036961,
0.0987258730624104, -19.982235773914,-38.6222133686728,0,
-11.982235773914,-38.6222133686728,
-0.0987258730624108,-8.23489607699048,-19.8286842829912,0,
8.23489607699048, 19.8286842829912,
0.0987258730624111, 12.594046336676,41.6905446479688,
0.0987258730624104,
8.23489607698957, 63.5524050129453, 0,
-8.2348960769915, 103.209773578928,-0.0987258730624108,
-11.9822357739149, 122.003302664609,0,
-19.9822357739149, 122.003302664609, 0.0987258730624114,
-15.6230855142285, 100.141442299633, 0,
0.84670663975362, 60.4840737336501, -0.0987258730624111
};
            
            Polyline pl = acad_lib.createfromArr(arr);
            Extents3d pExt = pl.GeometricExtents;
            // dy returns the profile's Y size through the ref parameter;
            // create_cover_ornament_volna uses it as the row spacing.
            dy = pExt.MaxPoint.Y - pExt.MinPoint.Y;//габарит по У 
            //высота орнамента
            Line vectorZ = new Line(p0, new Point3d(0,0,h));
            // The profile is extruded along a line from p0 up to Z = h, giving a solid of
            // thickness h.
            Solid3d resultBalk = acad_lib.Sweep(vectorZ, pl);
            return resultBalk;
        }
        /// <summary>
        /// Sweeps one petal to height h, stores it as block NamesOrnamet[code] + "_ELEM" (code 3
        /// gives IMG__SAN_ELEM), and returns 16 references turned in steps of 2π/16, i.e. 22.5°.
        /// </summary>
        public static List<Entity> create_cover_ornament_sun(double h, int code)
        {
            double[] upperOrnamet ={
               100.000000000065, -2.50000000001342,0.160364712215905,
               246.614477106764,85.1088891142437, -0.558350751712895,
               269.498850762114, 82.729370855791, 0,
               284.459888966049,71.5155140406355,0.0575362563402092,
               247.735371235492,156.195216267701,-0.221521892007893,
               245.463595901378,103.970368951356,-0.163358643366814,
               100.000000000065,2.49999999998658,0,
               100.000000000065, -2.50000000001342,0
            };
            Polyline pl = acad_lib.createfromArr(upperOrnamet);
            Line vectorZ = new Line(Point3d.Origin, new Point3d(0, 0, h));
            Solid3d upperSolidOrnament = acad_lib.Sweep(vectorZ, pl);
            //смещаем фрагмент в начало координат для ускорения работы
            Extents3d plExt = pl.GeometricExtents;
            Extents3d oExt = upperSolidOrnament.GeometricExtents;
            // The sweep may place the solid away from the profile, so it is shifted back by the
            // difference of the minimum corners.
            double vectX0 = plExt.MinPoint.X - oExt.MinPoint.X;//смещение в начало координат по Х
            double vectX1 = plExt.MinPoint.Y - oExt.MinPoint.Y;//смещение в начало координат по У
            upperSolidOrnament.TransformBy(
                Matrix3d.Displacement(new Vector3d(vectX0, vectX1, 0)));

            //а теперь изобразим фрагментом цветочек из 16 лепестков
            BlockReference fras_BlkRef = acad_lib.CREATE_BLOCK_ELEMENTS(
                new Entity[] { upperSolidOrnament },
                NamesOrnamet[code]+ "_ELEM", Point3d.Origin);
            double my_step = Math.PI * 2 / 16;
            List<Entity> elements = new List<Entity>();
            for (int i = 0; i < 16; i++)
            {
                BlockReference clone_brr1 =
                   fras_BlkRef.Clone() as BlockReference;
                clone_brr1.Rotation = Convert.ToDouble(i) * my_step;
                elements.Add(clone_brr1);
            }
            return elements;
        }


        

        /// <summary>
        /// Sweeps four closed outlines into one petal group, stores it as block NamesOrnamet[code]
        /// + "_ELEM", and returns references turned in 15° steps around the centre.
        /// </summary>
        public static List<Entity> create_cover_ornament_2(double h, int code)
        {
            double[] det1m ={
               122.703445017924, 48.660708797498, 0,
               130.594654916108, 19.2103125242974, 0,
                98.9353383049363, 14.5533100853821, 0,
                92.9571553165543, 36.8641733314403, 0,
               122.703445017924, 48.660708797498,0
                };

            double[] det1m1 ={
                182.821033552838, 46.9339098016326, 0,
                188.738947615324, 1.98288972275157, 0,
                 141.803865404047, 1.48979016206829, 0,
                137.357601928529, 35.2625142424978, 0,
                182.821033552838, 46.933909801633,0
                };
            double[] det1m2 ={
233.686951221692, 32.2268597158136, 0,
 231.713047999912, 62.0873240873973, 0,
 218.492266148794, 88.9341964128792, 0,
 179.896209558978,  72.772599122321, 0,
 189.802604833553, 50.857454686541, 0,
 192.180987083731, 26.9251852402627, 0,
233.686951221692, 32.2268597158136,0
};
            double[] det1m3 ={
 239.779120299706,  62.5401317551896, 0,
 241.80887663332,  31.834742547614, 0,
 247.795422083815,  1.65027450970189, 0,
 297.738947615324,  1.98288972275105,  0,
 288.106948618347,  75.1451857178074, 0,
 239.779120299706, 62.5401317551899, 0
};
            Polyline[] lpl = {acad_lib.createfromArr(det1m),
                              acad_lib.createfromArr(det1m1),
                              acad_lib.createfromArr(det1m2),
                              acad_lib.createfromArr(det1m3) };
            // The sweep path always ends at Z = 5, so h sets only how far down the solid reaches;
            // with h = 5 it spans Z 0 to 5.
            Line vectorZ = new Line(
              new Point3d(0, 0, 5 - h), new Point3d(0, 0, 5));
            List<Entity> lds = new List<Entity>();

            //строим фрагмент по полилиниям lpl смещивая их в начало координат.
            //(смещение для ускорения работы).
            for (int i = 0; i < 4; i++)
            {
                Solid3d tPSc = acad_lib.Sweep(vectorZ, lpl[i]);
                Extents3d plExt = lpl[i].GeometricExtents;
                Extents3d oExt = tPSc.GeometricExtents;
                double vectX0 = plExt.MinPoint.X - oExt.MinPoint.X;//смещение в начало координат по Х
                double vectX1 = plExt.MinPoint.Y - oExt.MinPoint.Y;//смещение в начало координат по У
                tPSc.TransformBy(
                    Matrix3d.Displacement(new Vector3d(vectX0, vectX1, 0)));
                lds.Add(tPSc);
            }
            //а теперь изобразим фрагментом цветочек из 24 лепестков
            BlockReference fras_BlkRef = acad_lib.CREATE_BLOCK_ELEMENTS(
                lds.ToArray(), NamesOrnamet[code] + "_ELEM", Point3d.Origin);
            double my_step = Math.PI / 12;
            List<Entity> elements = new List<Entity>();
            double angle = 0;
            // The loop stops once the summed angle reaches 2π, so the copy count depends on that
            // floating-point sum of π/12 steps.
            while (angle < Math.PI * 2)
            {
                BlockReference clone_brr1 =
                   fras_BlkRef.Clone() as BlockReference;
                clone_brr1.Rotation = angle;
                elements.Add(clone_brr1);
                angle += my_step;
            }
            return elements;
        }
        /// <summary>
        /// Создает блок образующий решетку
        /// </summary>
        public static BlockReference create_cover_resh(int Cnt)
        {
            // Width d = 33 and height hr = 16.5 are used for the grid rings and bars.
            double d = 33;  //ширина кольца (связка)
            double hr = d / 2; //высота кольца (связка)

            // The grid is built once and cached in vds_resh; Cnt does not affect it.
            if(vds_resh==null)
            {
                double f1 = Math.PI * 2 / 12;
                //Колпак ДК
                Solid3d row = acad_lib.CreateRing(rcnt1, 0, hr);
                row.BooleanOperation(BooleanOperationType.BoolUnite,
                     acad_lib.CreateRing(rcnt1, 104, hr + 3, 0, 0, 3));
                //диагональные линии
                Solid3d ds = new Solid3d();
                // Bar of 600 × 16.5 × 16.5, long enough to cross the whole cover of radius rLuk =
                // 300.
                ds.CreateBox(600, hr, hr);
                Solid3d ds2 = acad_lib.SelfCopyAsRotate(ds, f1);
                ds = acad_lib.SelfCopyAsRotate(ds2, 2 * f1);
                ds = acad_lib.SelfCopyAsRotate(ds2, 4 * f1);
                double br0 = rcnt1;//внутренний обрезной диаметр 
                                   //окружности в решетке
                for (int i = 0; i < 3; i++)
                {
                    // Ring bounds trace as br0 = 100: rings (133, 166), (199, 232), then (265,
                    // 300), the last one reaching rLuk.
                    double br1 = (i != 2) ? br0 + 2 * d : rLuk;
                    //кольца в решетке
                    row.BooleanOperation(BooleanOperationType.BoolUnite,
                     acad_lib.CreateRing(br0 + d, br1, hr));
                    br0 = br1;
                }
                row.BooleanOperation(BooleanOperationType.BoolUnite, ds);
                Entity[] elements = new Entity[] { row };
                vds_resh = acad_lib.CREATE_BLOCK_ELEMENTS(elements, 
                    BLKNAME_RH, p0);
            }
      
            // The "Д" label is added straight into imgs, raised to Z = hr/2 = 8.25, as a side
            // effect of building the grid.
            BlockReference irZ = Rus__D.Clone() as BlockReference;
            irZ.Position = new Point3d(0, 0, hr/2);
            imgs.Add(irZ);
            // sborka adds the returned grid clone to imgs.
            return vds_resh.Clone() as BlockReference;
        }
    }
}
