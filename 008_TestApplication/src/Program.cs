using System;
using System.Windows.Forms;

namespace AOConvertLaunchApp
{
    static class Program
    {
        /// <summary>
        /// Starts the conversion tool: shows frmTest.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.Run(new Test_Application.frmTest());
        }
    }
}
