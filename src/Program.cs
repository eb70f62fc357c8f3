/*
 * Entry point that starts the application with MainForm as its main window, running on an MTA
 * thread.
 */
using System;
using System.Windows.Forms;

namespace DaldeTro
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [MTAThread]
        static void Main()
        {
            Application.Run(new MainForm());
        }
    }
}
