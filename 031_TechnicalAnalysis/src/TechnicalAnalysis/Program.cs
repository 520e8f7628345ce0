/*
 * Starts the Windows Forms application with visual styles and allows only one running copy. The
 * first instance opens the main form with the command-line arguments, while a later one signals
 * the running process and ends. Any exception during startup is shown in a message box captioned
 * with the product name.
 */
using System;
using System.Windows.Forms;
using SpecialServices;

namespace TechnicalAnalysis
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            try
            {

                using (SingleProgramInstance SPI = new SingleProgramInstance("x5k6yz"))
                {
                    if (SPI.IsSingleInstance)
                    {
                        Application.Run(new TAMainForm(args));
                    }
                    else
                        SPI.RaiseOtherProcess();
                }
            }

            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
