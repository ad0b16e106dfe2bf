/*
 * Starts the Windows Forms app and runs Form1, whose constructor performs the whole dump.
 */
using System;
using System.Windows.Forms;

namespace LM3ed
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
        }
    }
}
