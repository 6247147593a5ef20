/*
 * Turns on visual styles, selects GDI text rendering for controls by default, then runs MainForm's
 * message loop until that form closes.
 */
using System;
using System.Windows.Forms;
using FileSend.Forms;

namespace FileSend
{
	/// <summary>
	/// Program.
	/// </summary>
    static class Program
    {
        /// <summary>
        /// 应用程序的主入口点。
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
