/*
 * Exposes one pipe segment's inner and outer diameter, arrival time, roughness and slope as
 * labelled, ordered properties. Every value is read through MyPotok.Mytrb. The two diameter
 * getters return 300 if any exception is thrown. Setters keep only in-range values and then call
 * SaveLocal_Data_Segments to store the change.
 */
using System;
using Autodesk.AutoCAD.Windows;
using System.ComponentModel;

namespace milania
{
   public class PotokInfo
   {
      public Potok MyPotok;
      public PotokInfo(Potok p)
      {
         MyPotok = p;
      }
      [DisplayName("1. Двн. , мм")]
      [Description("Внутрений диаметр трубы на участке, мм")]
      public int StartDiaInner
      {
         get
         {
            try
            {
               obmevel.psm_knl.psm_Kernel.Communic MyTrb = MyPotok.Mytrb;
               // Inner diameter is the project outer diameter minus twice sw; for example, 315 and
               // sw 18.7 give 277.6, which the int cast truncates to 277.
               return (int)(MyTrb.GetProjectDia(false) - 2 * MyTrb.sw);
            }
            catch
            {
               return 300;
            }
         }
      }

      [DisplayName("2. Днар., мм")]
      [Description("Наружный диаметр трубы на участке, мм")]
      public int StartDia
      {
         get
         {
            try
            {
               obmevel.psm_knl.psm_Kernel.Communic MyTrb = MyPotok.Mytrb;
               return MyTrb.GetProjectDia(false);
            }
            catch
            {
               return 300;
            }
         }
      }



      [DisplayName("3. Время добегания, мин.")]
      [Description("Время добегания воды на входе в расчетный участок, мин.")]
      public double stTime
      {
         get
         {
            // A segment whose n1 has no inputs uses the pipe's own tDibega; otherwise the time
            // comes from tStart.
            if (MyPotok.n1.input.Count == 0) return Math.Round(MyPotok.Mytrb.tDibega, 2);
            return Math.Round(MyPotok.tStart, 2);
         }
         set
         {

            // Only segments without incoming flows are editable, and only for values strictly
            // between 0 and 20; anything else is silently ignored.
            if (value > 0 && value < 20 && MyPotok.n1.input.Count == 0)
            {
               MyPotok.Mytrb.tDibega = value;
               MyPotok.Mytrb.MyTrassa.SaveLocal_Data_Segments(false, false, false);
            }
         }
      }

      [DisplayName("4. Шерховатость")]
      [Description("Шерховатость внутреннего покрытия трубы. Для ПЭ труб 0,01 для бетонных - 0,014")]
      public double Sherh
      {
         get
         {
            return MyPotok.Mytrb.Sherhov;
         }
         set
         {
            // Values outside the open range (0, 1) are dropped without error.
            if (value > 0 && value < 1)
            {
               MyPotok.Mytrb.Sherhov = value;
               MyPotok.Mytrb.MyTrassa.SaveLocal_Data_Segments(true, false, false);
            }

         }
      }

      [DisplayName("5. Уклон")]
      [Description("Уклон участка")]
      public double Uklon
      {
         get { return Math.Round(MyPotok.Mytrb.func_Uklon(), 4); }
      }
   }


}
