/*
 * Builds a small fixed-size About dialog in code, showing the product name and
 * Application.ProductVersion above an OK button.
 */
using System.Drawing;
using System.Windows.Forms;

namespace KhmerOCR
{
    public class frmAbout : Form
    {
        public frmAbout()
        {
            Label label = new Label();
            Button button = new Button();
            label.Text = "Khmer OCR\nVersion " + Application.ProductVersion;
            label.TextAlign = ContentAlignment.MiddleCenter;
            label.SetBounds(10, 10, 260, 60);
            button.Text = "OK";
            // Under ShowDialog, a click on this button closes the form with DialogResult.OK, and
            // AcceptButton below lets Enter do the same.
            button.DialogResult = DialogResult.OK;
            button.SetBounds(102, 80, 75, 23);
            Controls.Add(label);
            Controls.Add(button);
            AcceptButton = button;
            ClientSize = new Size(280, 115);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "About Khmer OCR";
        }
    }
}
