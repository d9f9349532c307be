namespace PAN_ImagePreviewer
{
    using PAN_ImagePanel;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class PAN_ImagePreviewerControl
    {
        private void InitializeComponent()
        {
            this.components = new Container();
            this.hScrollBar1 = new HScrollBar();
            this.vScrollBar1 = new VScrollBar();
            this.ImagePanelControl1 = new PAN_ImagePanelControl();
            this.SuspendLayout();
            // 
            // hScrollBar1
            // 
            this.hScrollBar1.Dock = DockStyle.Bottom;
            this.hScrollBar1.Name = "hScrollBar1";
            this.hScrollBar1.ValueChanged += new EventHandler(this.ScrollBar1_ValueChanged);
            // 
            // vScrollBar1
            // 
            this.vScrollBar1.Dock = DockStyle.Right;
            this.vScrollBar1.Name = "vScrollBar1";
            this.vScrollBar1.ValueChanged += new EventHandler(this.ScrollBar1_ValueChanged);
            // 
            // ImagePanelControl1
            // 
            this.ImagePanelControl1.Location = new Point(0, 0);
            this.ImagePanelControl1.Name = "ImagePanelControl1";
            this.ImagePanelControl1.Size = new Size(150, 150);
            this.ImagePanelControl1.IdentifyScrollPosition += new IdentifyScrollPositionHandler(this.ImagePanelControl1_IdentifyScrollPosition);
            // 
            // PAN_ImagePreviewerControl
            // 
            this.Controls.Add(this.hScrollBar1);
            this.Controls.Add(this.vScrollBar1);
            this.Controls.Add(this.ImagePanelControl1);
            this.Name = "PAN_ImagePreviewerControl";
            this.Size = new Size(150, 150);
            this.SizeChanged += new EventHandler(this.PAN_ImagePreviewerControl_SizeChanged);
            this.ResumeLayout(false);
        }
    }
}
