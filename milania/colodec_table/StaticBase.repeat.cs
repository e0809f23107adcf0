/*
 * Builds the catalog of leaf fields that a well table binds its columns to, grouped under eight
 * numbered parent entries whose Variants lists hold the leaves. The result becomes stdf when an
 * mgdTabs is constructed. FindField then scans each group's Variants in order for a name
 * containing a key, and MOSVODOSTOK also reads stdf[0].Variants[0] directly for the well number.
 * Every group and leaf here is given rounding 0, and each call returns new objects.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using obmevel.psm_knl;
using obmevel.psm_knl.Table;
using obmevel.psm_knl.Utils;


namespace colodec_table
{
    /// <summary>
    /// Holds the standard field tree for the manhole table: numbered groups with leaf fields.
    /// </summary>
    public static class StaticBase
    {
        /// <summary>
        /// Static slot typed as the mgdTabs from obmevel.psm_knl.psm_IntDataBase; CreateClassIzms
        /// does not use it.
        /// </summary>
        public static obmevel.psm_knl.psm_IntDataBase.mgdTabs mt;

        /// <summary>
        /// The "N.M." prefixes in the names are load-bearing: getData_Info picks each value by
        /// searching the name for them, so renaming or renumbering changes which value a column
        /// gets.
        /// </summary>
        public static List<FieldData> CreateClassIzms()
        {
            // t gathers the eight group entries in column order; t1 to t7 and t31 each hold one
            // group's leaves.
            List<FieldData> t = new List<FieldData>();
            List<FieldData> t1 = new List<FieldData>();

            // The defaults ("!", "I", "Нет", and so on) are shown when a cell value is not an int,
            // double or string.
            t1.Add(new FieldData("1.1. Номер колодца по плану", EdIzm.none, null, 0, "!"));
            // Only the text group carries defaults other than "-"; every leaf in the numeric
            // groups below falls back to "-".
            t1.Add(new FieldData("1.2. Грунтовые условия", EdIzm.none, null, 0, "I"));
            t1.Add(new FieldData("1.3. Обетонирование", EdIzm.none, null, 0, "Нет"));
            t1.Add(new FieldData("1.4. Тип основания", EdIzm.none, null, 0, "Монолитное"));
            t1.Add(new FieldData("1.5. Место установки люка", EdIzm.none, null, 0, "Газон"));
            t1.Add(new FieldData("1.6. Тип колодца по альбому", EdIzm.none, null, 0, "-"));

            // Group entries are never returned by FindField, which yields only Variants, so their
            // own rounding and default are not what MOSVODOSTOK's columns read.
            t.Add(new FieldData("1. Текстовое поле", EdIzm.none, t1, 0, "-"));

            List<FieldData> t2 = new List<FieldData>();
            // 2.1 is the field of the brackets column and of each grade column EditDynamicCell
            // adds, so all of them share this one FieldData.
            t2.Add(new FieldData("2.1. Изделие из бетона, шт.", EdIzm.unit, null, 0, "-"));
            t2.Add(new FieldData("2.2. Изделие из чугуна, шт.", EdIzm.unit, null, 0, "-"));
            t2.Add(new FieldData("2.3. Лестница, шт.", EdIzm.unit, null, 0, "-"));
            t2.Add(new FieldData("2.4. Скобы, шт.", EdIzm.unit, null, 0, "-"));

            t.Add(new FieldData("2. Изделие, шт.", EdIzm.unit, t2, 0, "-"));

            List<FieldData> t3 = new List<FieldData>();

            t3.Add(new FieldData("3.1. Лестница, кг", EdIzm.kg, null, 0, "-"));
            t3.Add(new FieldData("3.2. Гидрозоляция, кг", EdIzm.kg, null, 0, "-"));

            t.Add(new FieldData("3. Изделие, кг.", EdIzm.kg, t3, 0, "-"));

            // List names do not follow group numbers: t31 is group 4, t4 is group 5 and t7 is
            // group 8.
            List<FieldData> t31 = new List<FieldData>();

            t31.Add(new FieldData("4.1. Лестница, т", EdIzm.tn, null, 0, "-"));
            t31.Add(new FieldData("4.2. Гидроизоляция, т", EdIzm.tn, null, 0, "-"));

            t.Add(new FieldData("4. Изделие, тонна", EdIzm.tn, t31, 0, "-"));

            List<FieldData> t4 = new List<FieldData>();
            // FindField("5.1") lands on this entry because no leaf name in groups 1 to 4 contains
            // "5.1".
            t4.Add(new FieldData("5.1. Диаметр колодца, мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.2. Диаметр отводящей трубы, мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.3. Диаметр подлкл., мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.4. Высота колодца (его полная глубина), мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.5. Высота колодца (до лотка отводящей трубы), мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.6. Высота перепада (между лотками подключаемой и отводящей трубой), мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.7. Высота рабочей камеры колодца, мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.8. Высота горловины с плитой перекрытия, мм", EdIzm.mm, null, 0, "-"));
            t4.Add(new FieldData("5.9. Высота колец горловины, мм", EdIzm.mm, null, 0, "-"));

            t.Add(new FieldData("5. Линейное измерение, мм", EdIzm.mm, t4, 0, "-"));

            List<FieldData> t5 = new List<FieldData>();

            // 6.1 precedes 6.10 and 6.11, which also contain "6.1"; that order is what makes a
            // search for "6.1" land on this entry.
            t5.Add(new FieldData("6.1. Отметка сущ. поверхности, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.2. Отметка планир. поверхности, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.3. Отметка лотка отводящей трубы, м", EdIzm.m, null, 0, "-"));
            // 6.4 backs each side-invert column, one to three depending on maxConnect.
            t5.Add(new FieldData("6.4. Отметки лотка подключаемых труб, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.5. Отметка низа перекрытия, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.6. Отметка низа колодца, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.7. Высота колодца (его полная глубина), м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.8. Высота колодца (до лотка отводящей трубы), м", EdIzm.m, null, 0, "-"));
            // 6.9 backs the drop columns Н1 to Н3 in the same way.
            t5.Add(new FieldData("6.9. Высоты перепадов (между лотками подключаемой и отводящей трубой), м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.10. Высота рабочей камеры колодца, м", EdIzm.m, null, 0, "-"));
            t5.Add(new FieldData("6.11. Высота горловины с плитой перекрытия, м", EdIzm.m, null, 0, "-"));

            t.Add(new FieldData("6. Линейное измерение, м", EdIzm.m, t5, 0, "-"));

            List<FieldData> t6 = new List<FieldData>();

            // Groups 3, 4, 7 and 8 are not bound to any column in MOSVODOSTOK.
            t6.Add(new FieldData("7.1. Объем бетона на лоток, м3", EdIzm.m3, null, 0, "-"));
            t6.Add(new FieldData("7.2. Объем щебня на основание, м3", EdIzm.m3, null, 0, "-"));
            t6.Add(new FieldData("7.3. Объем песка на основание, м3", EdIzm.m3, null, 0, "-"));
            t6.Add(new FieldData("7.4. Объем бетона на основание, м3", EdIzm.m3, null, 0, "-"));
            t6.Add(new FieldData("7.5. Объем раствора на заделку швов, м3", EdIzm.m3, null, 0, "-"));

            t.Add(new FieldData("7. Объем, м3", EdIzm.m3, t6, 0, "-"));

            List<FieldData> t7 = new List<FieldData>();
            t7.Add(new FieldData("8.1. Площадь гидроизоляции (полная), м2", EdIzm.m2, null, 0, "-"));
            t7.Add(new FieldData("8.2. Площадь гидроизоляции (днища), м2", EdIzm.m2, null, 0, "-"));
            t7.Add(new FieldData("8.3. Площадь гидроизоляции (стен, горловин и покрывных элементов), м2", EdIzm.m2, null, 0, "-"));

            t.Add(new FieldData("8. Площадь, м2", EdIzm.m2, t7, 0, "-"));


            // Returns only t; the leaf lists are reachable solely through each group's Variants.
            return t;
        }
    }
}
