/*
 * Hosts an image panel beside a horizontal and a vertical scroll bar, and passes zoom, fit and
 * image calls straight through to that panel. Scrolling runs both ways: the bar values set the
 * panel's drawing position, and IdentifyScrollPosition sizes the bars from the image size and the
 * zoom factor. When the control is resized, the panel fills it, minus the bar thickness while
 * ScrollBarsVisible is set.
 */
namespace PAN_ImagePreviewer
{
    using PAN_ImagePanel;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class PAN_ImagePreviewerControl : UserControl
    {
        private HScrollBar hScrollBar1;
        private VScrollBar vScrollBar1;
        private bool ScrollBarsVisible;
        private Size OldDrawingPanelSize;
        public PAN_ImagePanelControl ImagePanelControl1;
        private Container components;

        public PAN_ImagePreviewerControl()
        {
            // The panel's size is read only after InitializeComponent has run.
            this.InitializeComponent();
            this.ScrollBarsVisible = false;
            this.OldDrawingPanelSize = this.ImagePanelControl1.Size;
        }

        public void FitToWindow()
        {
            this.ImagePanelControl1.FitToWindow();
        }

        public void ViewOriginalSize()
        {
            this.ImagePanelControl1.ViewOriginalSize();
        }

        private void ImagePanelControl1_IdentifyScrollPosition()
        {
            // This is the visible span in image pixels, truncated to an int: a 400-pixel-wide
            // panel at zoom 2 shows 200 image pixels, and at zoom 3 it shows 133.
            int visibleWidth = (int) (this.ImagePanelControl1.Width / this.ImagePanelControl1.ZoomFactor);
            int visibleHeight = (int) (this.ImagePanelControl1.Height / this.ImagePanelControl1.ZoomFactor);
            // Read before either bar moves: each bar's ValueChanged sets DrawingPosition from both
            // bars.
            PointF position = this.ImagePanelControl1.DrawingPosition;
            // The range of each bar is the full image size in pixels.
            this.hScrollBar1.Maximum = this.ImagePanelControl1.Image.Width;
            this.vScrollBar1.Maximum = this.ImagePanelControl1.Image.Height;
            // If the whole width fits, scrolling is turned off and reset to the left edge; a
            // 150-pixel image in a 200-pixel view is one example.
            if (visibleWidth >= this.ImagePanelControl1.Image.Width)
            {
                this.hScrollBar1.Enabled = false;
                this.hScrollBar1.Value = 0;
            }
            else
            {
                // For a 1000-pixel image with 200 visible, LargeChange is 200, so the WinForms bar
                // tops out at 801.
                this.hScrollBar1.LargeChange = visibleWidth;
                this.hScrollBar1.Enabled = true;
                // Setting Value throws if the stored position is outside 0..Maximum.
                this.hScrollBar1.Value = (int) position.X;
            }
            if (visibleHeight >= this.ImagePanelControl1.Image.Height)
            {
                this.vScrollBar1.Enabled = false;
                this.vScrollBar1.Value = 0;
            }
            else
            {
                this.vScrollBar1.LargeChange = visibleHeight;
                this.vScrollBar1.Enabled = true;
                this.vScrollBar1.Value = (int) position.Y;
            }
        }

        private void PAN_ImagePreviewerControl_SizeChanged(object sender, EventArgs e)
        {
            Size size = new Size(base.Width, base.Height);
            if (this.ScrollBarsVisible)
            {
                size = new Size(base.Width - this.vScrollBar1.Width, base.Height - this.hScrollBar1.Height);
            }
            this.ImagePanelControl1.Size = size;
        }

        private void ScrollBar1_ValueChanged(object sender, EventArgs e)
        {
            // Both bars are read, so moving either one sets the whole position.
            this.ImagePanelControl1.DrawingPosition = new Point(this.hScrollBar1.Value, this.vScrollBar1.Value);
        }

        public void Zoom(bool zoomIn, int Value)
        {
            this.ImagePanelControl1.Zoom(zoomIn, Value);
        }

        public void ZoomIn()
        {
            this.ImagePanelControl1.ZoomIn();
        }

        public void ZoomOut()
        {
            this.ImagePanelControl1.ZoomOut();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        public Image Image
        {
            get
            {
                return this.ImagePanelControl1.Image;
            }
            set
            {
                // A null image leaves the panel's visibility as it was.
                if (value != null)
                {
                    this.ImagePanelControl1.Visible = true;
                }
                this.ImagePanelControl1.Image = value;
            }
        }
    }
}
