/*
 * Starts the Windows Forms application with visual styles, sends unhandled UI-thread exceptions to
 * a message box showing only their message, and runs the MAIN form until it closes.
 */
using System;
using System.Windows.Forms;
using EVTARO.Util;

namespace CyviZo
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            // Both rendering settings must be applied before any window is created, so they come
            // before MAIN is constructed.
            Application.SetCompatibleTextRenderingDefault(false);

            //Global exception event
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);
            Application.Run(new MAIN());
        }

        private static void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            MessageBox.Show(e.Exception.Message, "ETAXSign - An error occured", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
}
