using System;
using System.Windows.Forms;

namespace MinoLix.SecureMe.Wizard
{
   static class Program
   {
      /// <summary>
      /// Starts the setup wizard. The first argument names the UI culture, English by default.
      /// </summary>
      [STAThread]
      static void Main(string[] args)
      {
         Application.EnableVisualStyles();
         Application.Run(new frmWizard(args.Length > 0 ? args[0] : "en"));
      }
   }
}
