/*
 * Builds the catalog of fields a well table can draw from, as a two-level list: eight numbered
 * groups whose Variants hold the leaf fields. The mgdTabs constructor stores the result as stdf.
 * MOSVODOSTOK binds most of its columns to a leaf through FindField, which returns the first leaf
 * in catalog order whose name contains a key such as "6.2". For the well number it reads
 * stdf[0].Variants[0] directly. Each call creates new lists and FieldData objects, so every
 * mgdTabs gets its own catalog.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace colodec_table
{
    public static class StaticBase
    {
        /// <summary>
        /// One shared mgdTabs for the process; CreateClassIzms neither reads nor sets it.
        /// </summary>
        public static mgdTabs mt;
        /// <summary>
        /// Builds a new two-level template on every call: eight groups whose Variants hold the leaf
        /// fields. Leaves have no Variants, rounding 0, and the default text shown when nothing
        /// else is found.
        /// </summary>
        public static List<FieldData> CreateClassIzms()
        {
            // Only shapka is returned; the lists A to H reach the caller only as the Variants of
            // their group entries.
            List<FieldData> shapka = new List<FieldData>();

            List<FieldData> A = new List<FieldData>();

            // The "N.M." prefix in each name is the key that FieldData.getData_Info searches for.
            // Renumbering or rewording a prefix therefore changes which value fills that column.
            A.Add(new FieldData("1.1. Номер колодца по плану", EdIzm.none, null, 0, "!"));
            // Of this group, MOSVODOSTOK binds 1.1 by position and 1.3, 1.4 and 1.5 by key; moving
            // 1.1 away from the first slot of the first group changes the well-number column.
            A.Add(new FieldData("1.2. Грунтовые условия", EdIzm.none, null, 0, "I" ));
            A.Add(new FieldData("1.3. Обетонирование", EdIzm.none, null, 0, "Нет"));
            A.Add(new FieldData("1.4. Тип основания", EdIzm.none, null, 0, "Монолитное"));
            A.Add(new FieldData("1.5. Место установки люка", EdIzm.none, null, 0, "Газон"));
            A.Add(new FieldData("1.6. Тип колодца по альбому", EdIzm.none, null, 0, "-"));
            // A group entry passes its leaf list as Variants and keeps the default rounding and
            // "-".
            shapka.Add(new FieldData("1. Текстовое поле", EdIzm.none, A));

            //------------------
            List<FieldData> B = new List<FieldData>();

            // MOSVODOSTOK binds 2.1 to the brackets column and to every grade column that
            // EditDynamicCell adds under the chamber, neck-ring and support-element groups.
            B.Add(new FieldData("2.1. Изделие из бетона, шт.", EdIzm.unit, null, 0, "-"));
            B.Add(new FieldData("2.2. Изделие из чугуна, шт.", EdIzm.unit, null, 0, "-"));
            B.Add(new FieldData("2.3. Лестница, шт.", EdIzm.unit, null, 0, "-"));
            B.Add(new FieldData("2.4. Скобы, шт.", EdIzm.unit, null, 0, "-"));
            // Groups and leaves each carry their own EdIzm. presentEdIzm reports the unit of the
            // FieldData it is called on, so a group and its leaves may show different units.
            shapka.Add(new FieldData("2. Изделие, шт.", EdIzm.unit, B));

            //------------------
            List<FieldData> C = new List<FieldData>();

            // The kg and tonne groups are not looked up by MOSVODOSTOK.
            C.Add(new FieldData("3.1. Лестница, кг", EdIzm.kg, null, 0, "-"));
            C.Add(new FieldData("3.2. Гидрозоляция, кг", EdIzm.kg, null, 0, "-"));
            shapka.Add(new FieldData("3. Изделие, кг.", EdIzm.kg, C));

            //------------------
            List<FieldData> D = new List<FieldData>();

            D.Add(new FieldData("4.1. Лестница, т", EdIzm.tn, null, 0, "-"));
            D.Add(new FieldData("4.2. Гидроизоляция, т", EdIzm.tn, null, 0, "-"));
            shapka.Add(new FieldData("4. Изделие, тонна", EdIzm.tn, D));

            //------------------
            List<FieldData> E = new List<FieldData>();

            // MOSVODOSTOK uses 5.1, 5.2, 5.3, 5.7 and 5.9 here; 5.3 is bound to each of the one to
            // three side-connection diameter columns.
            E.Add(new FieldData("5.1. Диаметр колодца, мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.2. Диаметр отводящей трубы, мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.3. Диаметр подлкл., мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.4. Высота колодца (его полная глубина), мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.5. Высота колодца (до лотка отводящей трубы), мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.6. Высота перепада (между лотками подключаемой и отводящей трубой), мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.7. Высота рабочей камеры колодца, мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.8. Высота горловины с плитой перекрытия, мм", EdIzm.mm, null, 0, "-"));
            E.Add(new FieldData("5.9. Высота колец горловины, мм", EdIzm.mm, null, 0, "-"));
            shapka.Add(new FieldData("5. Линейное измерение, мм", EdIzm.mm, E));

            //------------------
            List<FieldData> F = new List<FieldData>();

            // Keys are matched as substrings, so order decides ties: FindField("6.1") would also
            // match 6.10 and 6.11, and returns 6.1 only because it is listed before them.
            F.Add(new FieldData("6.1. Отметка сущ. поверхности, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.2. Отметка планир. поверхности, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.3. Отметка лотка отводящей трубы, м", EdIzm.m, null, 0, "-"));
            // One FieldData for 6.4 backs all of the one to three side-invert columns that
            // maxConnect allows.
            F.Add(new FieldData("6.4. Отметки лотка подключаемых труб, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.5. Отметка низа перекрытия, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.6. Отметка низа колодца, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.7. Высота колодца (его полная глубина), м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.8. Высота колодца (до лотка отводящей трубы), м", EdIzm.m, null, 0, "-"));
            // 6.9 is likewise shared by the drop columns Н1 to Н3.
            F.Add(new FieldData("6.9. Высоты перепадов (между лотками подключаемой и отводящей трубой), м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.10. Высота рабочей камеры колодца, м", EdIzm.m, null, 0, "-"));
            F.Add(new FieldData("6.11. Высота горловины с плитой перекрытия, м", EdIzm.m, null, 0, "-"));
            shapka.Add(new FieldData("6. Линейное измерение, м", EdIzm.m, F));

            //------------------
            List<FieldData> G = new List<FieldData>();

            // Neither the volume group nor the area group below is bound to a column by
            // MOSVODOSTOK.
            G.Add(new FieldData("7.1. Объем бетона на лоток, м3", EdIzm.m3, null, 0, "-"));
            G.Add(new FieldData("7.2. Объем щебня на основание, м3", EdIzm.m3, null, 0, "-"));
            G.Add(new FieldData("7.3. Объем песка на основание, м3", EdIzm.m3, null, 0, "-"));
            G.Add(new FieldData("7.4. Объем бетона на основание, м3", EdIzm.m3, null, 0, "-"));
            G.Add(new FieldData("7.5. Объем раствора на заделку швов, м3", EdIzm.m3, null, 0, "-"));
            shapka.Add(new FieldData("7. Объем, м3", EdIzm.m3, G));

            //------------------
            List<FieldData> H = new List<FieldData>();

            H.Add(new FieldData("8.1. Площадь гидроизоляции (полная), м2", EdIzm.m2, null, 0, "-"));
            H.Add(new FieldData("8.2. Площадь гидроизоляции (днища), м2", EdIzm.m2, null, 0, "-"));
            H.Add(new FieldData("8.3. Площадь гидроизоляции (стен, горловин и покрывных элементов), м2", EdIzm.m2, null, 0, "-"));
            // A key missing from every group makes FindField return null, and MOSVODOSTOK passes
            // that null on to the header as its field.
            shapka.Add(new FieldData("8. Площадь, м2", EdIzm.m2, H));

            // Groups and leaves keep the order in which they were added, and the table columns
            // follow it.
            return shapka;
        }
    }


}
