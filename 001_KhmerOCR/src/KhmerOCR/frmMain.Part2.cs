using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace KhmerOCR
{
    public partial class frmMain
    {
        private void Initialize()
        {
        }

        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            throw new NotImplementedException();
        }

        private void scanToolStripMenuItem_Click(object sender, EventArgs e)
        {
            throw new NotImplementedException();
        }

        private unsafe sbyte* stringToChar(string str)
        {
            throw new NotImplementedException();
        }
    }
}
