using System;
using System.Windows.Forms;

namespace AIStoCRMContractMigration
{
    static class Program
    {
        /// <summary>
        /// The start of the migration tool: runs the SQLUpgrade form.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.Run(new SQLUpgrade());
        }
    }
}
