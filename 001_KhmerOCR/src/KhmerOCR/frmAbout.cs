using System.Windows.Forms;

namespace KhmerOCR
{
    public class frmAbout : Form
    {
    }
}
