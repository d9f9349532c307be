using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace KhmerOCR
{
    public partial class frmMain
    {
        private void Initialize()
        {
            string path = Application.StartupPath + @"\Recognizers\";
            prerequisite = new Prerequisite();
            prerequisite.Code = GetContent(path + "Code.txt");
            prerequisite.IdDescription = GetContent(path + "IdDescription.txt");
            prerequisite.Verif = GetContent(path + "Verif.txt");
            prerequisite.Elim = GetContent(path + "Elim.txt");
            Hashtable parentSupport = GetContent(path + "ParentSupport.txt");
            prerequisite.ParentSupport = new string[parentSupport.Count];
            parentSupport.Keys.CopyTo(prerequisite.ParentSupport, 0);
            FrameSizeX = 36;
            FrameSizeY = 8;
        }

        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            openFileDialog1.FileName = "";
            openFileDialog1.Filter = "Bitmap (*.bmp)|*.bmp";
            if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                OpenPage(openFileDialog1.FileName);
            }
        }

        /// <summary>
        /// Status 1 means the file was read as a monochrome bitmap; anything else keeps the old
        /// page and preview. The preview is read from a copy in memory, so the file stays unlocked.
        /// </summary>
        private unsafe void OpenPage(string name)
        {
            int status;
            fileName = name;
            fileInfo = new FileInfo(name);
            Page opened = new Page(name, FrameSizeX, FrameSizeY, prerequisite, toolStripStatusLabel1, &status);
            if (status != 1)
            {
                MessageBox.Show("This file is not a monochrome bitmap.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            page = opened;
            ImagePreviewer.Image = Image.FromStream(new MemoryStream(File.ReadAllBytes(name)));
            SetStatusOnPreviewChanged(false);
        }

        /// <summary>
        /// A cancelled scan returns null and changes nothing. SaveFile does not overwrite, so the
        /// Scan.bmp of an earlier scan is deleted first.
        /// </summary>
        private void scanToolStripMenuItem_Click(object sender, EventArgs e)
        {
            WIA.ImageFile image = new WIA.CommonDialog().ShowAcquireImage(WIA.WiaDeviceType.ScannerDeviceType, WIA.WiaImageIntent.TextIntent, WIA.WiaImageBias.MaximizeQuality, "{B96B3CAB-0728-11D3-9D7B-0000F81EF32E}", false, true, false);
            if (image != null)
            {
                string str = Application.StartupPath + @"\Recognizers\Scan.bmp";
                if (File.Exists(str))
                {
                    File.Delete(str);
                }
                image.SaveFile(str);
                OpenPage(str);
            }
        }

        private unsafe sbyte* stringToChar(string str)
        {
            return (sbyte*)Marshal.StringToHGlobalAnsi(str).ToPointer();
        }
    }
}
