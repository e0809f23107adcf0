/*
 * Shows a Shema_VDS in a property grid with three read-only values: the fill ratio Ht and the
 * section's inner and outer diameters. Each diameter falls back to 300 when reading it fails.
 */
using System;
using Autodesk.AutoCAD.Windows;
using System.ComponentModel;

namespace milania
{
   /// <summary>
   /// Both diameters come from the section returned by RemotePotok.
   /// </summary>
   public class ShemaInfo
   {
      /// <summary>
      /// Set only by the constructor. The getters read it on every call, so the grid shows current
      /// values.
      /// </summary>
      public Shema_VDS MyShema;
      public ShemaInfo(Shema_VDS s)
      {
         MyShema = s;
      }
      /// <summary>
      /// The value is rounded to two places, so an Ht of 0.6666 shows as 0.67. With no setter, the
      /// grid shows it read-only.
      /// </summary>
      [DisplayName("1. Наполняемойсть трубы")]
      [Description("Наполняемойсть трубы. Рекомендуемые значания: Для сети водостока 1, Для канализации от 0,5 до 0,7")]
      public double NapTrb { get { return Math.Round(MyShema.Ht, 2); } }

      [DisplayName("2. Двн. , мм")]
      [Description("Начальный внутренний диаметр, мм")]
      public int StartDiaInner
      {
         get
         {
            try
            {
               obmevel.psm_knl.psm_Kernel.Communic trb = MyShema.RemotePotok().Mytrb;
               // Outer diameter less two walls, truncated to whole millimetres.
               return (int)(trb.GetProjectDia(false) - 2 * trb.sw);
            }
            catch
            {
               // Any failure, including RemotePotok throwing, shows 300.
               return 300;
            }
         }
      }
      [DisplayName("3. Днар., мм")]
      [Description("Начальный наружный диаметр, мм")]
      public int StartDiaOut
      {
         get
         {
            try
            {
               // RemotePotok is called again here, so each diameter is looked up separately.
               return MyShema.RemotePotok().Mytrb.GetProjectDia(false);
            }
            catch { return 300; }
         }
      }
   }
}
