/*
 * A Windows Forms user control that shows one bitmap scaled into its client area and supports
 * fitting to the window, wheel or button zoom in ten percent steps, viewing at original size, and
 * dragging with the left button to pan. The shared view state is Position, the top-left of the
 * visible region in image pixels, and zoomFactor, the number of screen pixels per image pixel,
 * together with values derived from them. Setters and mouse handlers change that state, clamp it
 * with ValidateBoundaries, then call Invalidate. OnPaint then maps the visible region onto the
 * client area and raises IdentifyScrollPosition, so listeners can read DrawingPosition. InZoomMode
 * records whether the user chose a zoom, which stops resizing from refitting the image.
 */
namespace PAN_ImagePanel
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class PAN_ImagePanelControl : UserControl
    {
        public PAN_ImagePanelControl()
        {
            // The flag stays false if InitializeComponent or SetStyle throws, and the finally
            // block then disposes the half-built control before the exception leaves the
            // constructor.
            bool constructed = false;
            try
            {
                InitializeComponent();
                // Painting everything in WM_PAINT into a double buffer stops the background clear
                // and the image draw from flickering separately.
                this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
                this.SetStyle(ControlStyles.DoubleBuffer, true);
                this.zoomFactor = 1.0;
                this.InZoomMode = false;
                this.Panable = false;
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    base.Dispose(true);
                }
            }
        }

        public event IdentifyScrollPositionHandler IdentifyScrollPosition
        {
            // Synchronized accessors lock on the control instance, so concurrent subscribe and
            // unsubscribe calls cannot lose a handler.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add => 
                this.identifyScrollPositionHandler = (IdentifyScrollPositionHandler) Delegate.Combine(this.identifyScrollPositionHandler, value);
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove => 
                this.identifyScrollPositionHandler = (IdentifyScrollPositionHandler) Delegate.Remove(this.identifyScrollPositionHandler, value);
        }

        protected void raise_IdentifyScrollPosition()
        {
            // Copying the delegate to a local first means a handler removed on another thread
            // cannot null the field between the check and the call.
            IdentifyScrollPositionHandler handler = this.identifyScrollPositionHandler;
            if (handler != null)
            {
                handler();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (!disposing)
            {
                base.Dispose(false);
            }
            else
            {
                // The finally block ensures base disposal runs even if disposing the component
                // container throws.
                try
                {
                    this.DisposeComponents();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
        }

        private void DisposeComponents()
        {
            Container container = this.components;
            if (container != null)
            {
                container.Dispose();
            }
        }

        private void DrawImage(Graphics g)
        {
            if (this.image != null)
            {
                g.PixelOffsetMode = PixelOffsetMode.Half;
                g.SmoothingMode = SmoothingMode.None;
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                // Panning is enabled only when the scaled image covers the client area in both
                // directions, with equal size counting as covering.
                if ((this.ActualDisplaySize.Width >= this.ClientSize.Width) && (this.ActualDisplaySize.Height >= this.ClientSize.Height))
                {
                    this.Panable = true;
                }
                else
                {
                    this.Panable = false;
                }
                // Centres a smaller image in the client area. The subtraction is integer division,
                // so a 401-pixel client and a 200-pixel image give x = 100. A negative result
                // means the image overflows the client, and it is clamped to 0 below.
                float x = (this.ClientSize.Width - this.ActualDisplaySize.Width) / 2;
                float y = (this.ClientSize.Height - this.ActualDisplaySize.Height) / 2;
                if (y <= 0f)
                {
                    y = 0f;
                }
                if (x <= 0f)
                {
                    x = 0f;
                }
                // The destination is the full client size and the source is the visible image
                // region measured in image pixels. DrawImage scales one onto the other. For
                // example, a 400×300 client showing an 800×600 image at zoom 0.5 maps an 800×600
                // source onto 400×300.
                this.des = new RectangleF(x, y, this.ClientSize.Width, this.ClientSize.Height);
                this.src = new RectangleF(this.Position.X, this.Position.Y, this.DrawingWidth, this.DrawingHeight);
                g.DrawImage(this.image, this.des, this.src, GraphicsUnit.Pixel);
                this.raise_IdentifyScrollPosition();
            }
        }

        public void FitToWindow()
        {
            if (this.image != null)
            {
                this.InZoomMode = false;
                double height = this.ClientSize.Height;
                double width = this.ClientSize.Width;
                // The smaller of the two ratios keeps the whole image visible. A 400×300 client
                // with a 1000×500 image gives min(0.4, 0.6) = 0.4. The ZoomFactor setter then
                // clamps this value and recomputes the derived sizes.
                this.ZoomFactor = Math.Min(width / this.image.Width, height / this.image.Height);
                this.Invalidate();
            }
        }

        private void InitializeComponent()
        {
            base.SuspendLayout();
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.Control;
            base.Name = "PAN_ImagePanelControl";
            base.MouseWheel += new MouseEventHandler(this.PAN_ImagePanelControl_MouseWheel);
            base.MouseMove += new MouseEventHandler(this.PAN_ImagePanelControl_MouseMove);
            base.MouseDown += new MouseEventHandler(this.PAN_ImagePanelControl_MouseDown);
            base.Resize += new EventHandler(this.PAN_ImagePanelControl_Resize);
            base.MouseHover += new EventHandler(this.PAN_ImagePanelControl_MouseHover);
            base.MouseUp += new MouseEventHandler(this.PAN_ImagePanelControl_MouseUp);
            base.ResumeLayout(false);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Clearing first removes the previous frame, including any margins around a centred
            // image.
            e.Graphics.Clear(this.BackColor);
            this.DrawImage(e.Graphics);
            base.OnPaint(e);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // A refit happens only while the user has not chosen a zoom. Once Zoom or
            // ViewOriginalSize has set InZoomMode, the chosen scale survives resizing.
            if ((this.image != null) && !this.InZoomMode)
            {
                this.FitToWindow();
            }
            base.OnSizeChanged(e);
        }

        private void PAN_ImagePanelControl_MouseDown(object sender, MouseEventArgs e)
        {
            if (this.image != null)
            {
                if (this.Panable)
                {
                    // The cursor file is loaded from the application's startup folder each time.
                    this.Cursor = new Cursor(Application.StartupPath + @"\Hand2.cur");
                }
                else
                {
                    this.Cursor = Cursors.Default;
                }
                // Records the press point, which MouseMove uses as the origin of the first drag
                // delta.
                this.StartPoint = new Point(e.X, e.Y);
            }
        }

        private void PAN_ImagePanelControl_MouseHover(object sender, EventArgs e)
        {
            if (this.Panable)
            {
                this.Cursor = new Cursor(Application.StartupPath + @"\Hand1.cur");
            }
            else
            {
                this.Cursor = Cursors.Default;
            }
        }

        private void PAN_ImagePanelControl_MouseMove(object sender, MouseEventArgs e)
        {
            if ((this.image != null) && (e.Button == MouseButtons.Left))
            {
                // The delta is start minus current. Dragging right therefore moves Position left,
                // so the image follows the pointer.
                int deltaX = this.StartPoint.X - e.X;
                int deltaY = this.StartPoint.Y - e.Y;
                // Dividing by zoomFactor converts screen pixels to image pixels. A 20-pixel drag
                // at zoom 2 moves the view 10 image pixels.
                this.Position.X += (float) (deltaX / this.zoomFactor);
                this.Position.Y += (float) (deltaY / this.zoomFactor);
                this.ValidateBoundaries();
                // Resetting the start point makes each move event apply only the distance moved
                // since the previous event.
                this.StartPoint = new Point(e.X, e.Y);
                this.Invalidate();
            }
        }

        private void PAN_ImagePanelControl_MouseUp(object sender, MouseEventArgs e)
        {
            if (this.Panable)
            {
                this.Cursor = new Cursor(Application.StartupPath + @"\Hand1.cur");
            }
            else
            {
                this.Cursor = Cursors.Default;
            }
        }

        private void PAN_ImagePanelControl_MouseWheel(object sender, MouseEventArgs e)
        {
            if (this.image != null)
            {
                if (e.Delta > 0)
                {
                    this.Zoom(true);
                }
                else
                {
                    this.Zoom(false);
                }
            }
        }

        private void PAN_ImagePanelControl_Resize(object sender, EventArgs e)
        {
            // Uses the control's outer Height and Width, not ClientSize as the other callers do,
            // to size the visible region in image pixels.
            this.DrawingHeight = (float) (base.Height / this.zoomFactor);
            this.DrawingWidth = (float) (base.Width / this.zoomFactor);
        }

        private void ValidateBoundaries()
        {
            if (this.image != null)
            {
                // Clamps Position to between 0 and the image size minus the visible size in image
                // pixels, so the view never runs past the image's right or bottom edge.
                if (this.Position.X < 0f)
                {
                    this.Position.X = 0f;
                }
                if (this.Position.X > (this.image.Width - ((float) (this.ClientSize.Width / this.zoomFactor))))
                {
                    this.Position.X = this.image.Width - ((float) (this.ClientSize.Width / this.zoomFactor));
                }
                if (this.Position.Y < 0f)
                {
                    this.Position.Y = 0f;
                }
                if (this.Position.Y > (this.image.Height - ((float) (this.ClientSize.Height / this.zoomFactor))))
                {
                    this.Position.Y = this.image.Height - ((float) (this.ClientSize.Height / this.zoomFactor));
                }
                // When the view is larger than the image, the upper bound is negative. For
                // example, an image 100 wide in a 400-wide client at zoom 1 gives -300. These
                // repeated checks pull the position back to 0.
                if (this.Position.X < 0f)
                {
                    this.Position.X = 0f;
                }
                if (this.Position.Y < 0f)
                {
                    this.Position.Y = 0f;
                }
            }
        }

        private void Zoom(bool zoomIn)
        {
            if (this.image != null)
            {
                // The centre comes from the source rectangle of the last draw, so the point at the
                // middle of the screen stays in place across the zoom.
                PointF center = new PointF(0f, 0f);
                center.X = (float) (this.Position.X + (this.src.Width / 2.0));
                center.Y = (float) (this.Position.Y + (this.src.Height / 2.0));
                if (zoomIn)
                {
                    // Each step multiplies by 1.1 or 0.9 and rounds to two decimals. From 1.0,
                    // zooming in gives 1.1, then 1.21, then 1.33.
                    this.ZoomFactor = Math.Round(this.ZoomFactor * 1.1, 2);
                }
                else
                {
                    this.ZoomFactor = Math.Round(this.ZoomFactor * 0.9, 2);
                }
                // Places the new, smaller or larger, visible region around the saved centre, using
                // the client size divided by the new factor.
                this.Position.X = center.X - ((float) ((this.ClientSize.Width / this.ZoomFactor) / 2.0));
                this.Position.Y = center.Y - ((float) ((this.ClientSize.Height / this.ZoomFactor) / 2.0));
                this.ValidateBoundaries();
                this.InZoomMode = true;
                this.Invalidate();
            }
        }

        /// <summary>
        /// The new factor is based on Value, not the current factor, so Value 2 with zoomIn gives
        /// 2.2. Unlike the private overload, this one neither sets InZoomMode nor invalidates.
        /// </summary>
        public void Zoom(bool zoomIn, int Value)
        {
            PointF center = new PointF(0f, 0f);
            center.X = (float) (this.Position.X + (this.src.Width / 2.0));
            center.Y = (float) (this.Position.Y + (this.src.Height / 2.0));
            if (zoomIn)
            {
                this.ZoomFactor = Math.Round(Value * 1.1, 2);
            }
            else
            {
                this.ZoomFactor = Math.Round(Value * 0.9, 2);
            }
            this.Position.X = center.X - ((float) ((this.ClientSize.Width / this.ZoomFactor) / 2.0));
            this.Position.Y = center.Y - ((float) ((this.ClientSize.Height / this.ZoomFactor) / 2.0));
            this.ValidateBoundaries();
        }

        public void ZoomIn()
        {
            this.Zoom(true);
        }

        public void ZoomOut()
        {
            this.Zoom(false);
        }

        public void ViewOriginalSize()
        {
            if (this.image != null)
            {
                // Marks the view as user-zoomed so that a resize keeps the 1:1 scale instead of
                // refitting.
                this.InZoomMode = true;
                this.ZoomFactor = 1.0;
                this.Position = new PointF(0f, 0f);
                this.Invalidate();
            }
        }

        public System.Drawing.Image Image
        {
            get => 
                this.image;
            set
            {
                // The control's copy of the previous picture is released once the new one is set.
                Bitmap previous = this.image;
                // A null value clears the picture, and the previous bitmap is still disposed
                // below.
                if (value == null)
                {
                    this.image = null;
                    this.Invalidate();
                }
                else
                {
                    this.Position = new PointF(0f, 0f);
                    // Computed with the old zoomFactor. FitToWindow below recomputes these values
                    // with the new factor.
                    this.DrawingWidth = (float) (this.ClientSize.Width / this.zoomFactor);
                    this.DrawingHeight = (float) (this.ClientSize.Height / this.zoomFactor);
                    RectangleF bounds = new RectangleF(0f, 0f, value.Width, value.Height);
                    Bitmap bitmap = new Bitmap(value);
                    this.image = bitmap;
                    // The field ends up holding a premultiplied 32-bit ARGB clone of the
                    // intermediate copy, which is disposed straight away.
                    this.image = bitmap.Clone(bounds, PixelFormat.Format32bppPArgb);
                    bitmap.Dispose();
                    // Assigned to the field directly, so the 0.05 to 15 clamp is applied only when
                    // FitToWindow goes through the ZoomFactor setter.
                    this.zoomFactor = Math.Min((double) this.ClientSize.Width / this.image.Width, (double) this.ClientSize.Height / this.image.Height);
                    this.ActualDisplaySize.Width = (int) (this.image.Width * this.zoomFactor);
                    this.ActualDisplaySize.Height = (int) (this.image.Height * this.zoomFactor);
                    this.des = new RectangleF((this.ClientSize.Width - this.ActualDisplaySize.Width) / 2, (this.ClientSize.Height - this.ActualDisplaySize.Height) / 2, this.ClientSize.Width, this.ClientSize.Height);
                    this.FitToWindow();
                }
                if (previous != null)
                {
                    previous.Dispose();
                }
            }
        }

        public double ZoomFactor
        {
            get => 
                this.zoomFactor;
            set
            {
                // Clamps to the range 0.05 to 15. Then, if an image is loaded, it recomputes the
                // on-screen image size and the visible region in image pixels, and re-clamps
                // Position to match the new scale.
                this.zoomFactor = value;
                if (value > 15.0)
                {
                    this.zoomFactor = 15.0;
                }
                if (this.zoomFactor < 0.05)
                {
                    this.zoomFactor = 0.05;
                }
                if (this.image != null)
                {
                    this.ActualDisplaySize.Width = (int) (this.image.Width * this.zoomFactor);
                    this.ActualDisplaySize.Height = (int) (this.image.Height * this.zoomFactor);
                    this.DrawingHeight = (float) (this.ClientSize.Height / this.zoomFactor);
                    this.DrawingWidth = (float) (this.ClientSize.Width / this.zoomFactor);
                    this.ValidateBoundaries();
                }
            }
        }

        public PointF DrawingPosition
        {
            get => 
                this.Position;
            set
            {
                // The value is stored as given. Clamping happens only on the next pan, zoom or
                // factor change.
                this.Position = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Delegate chain behind the IdentifyScrollPosition event. It is null when nothing is
        /// subscribed.
        /// </summary>
        private IdentifyScrollPositionHandler identifyScrollPositionHandler;
        private Container components;
        /// <summary>
        /// The control's own premultiplied copy of the assigned image. It is disposed when a new
        /// image replaces it.
        /// </summary>
        private Bitmap image;
        /// <summary>
        /// The source and destination rectangles of the last draw. Zoom reads the source
        /// rectangle's size to find the current centre.
        /// </summary>
        private RectangleF src;
        private RectangleF des;
        /// <summary>
        /// The size of the visible region in image pixels, which is the client size divided by
        /// zoomFactor.
        /// </summary>
        private float DrawingWidth;
        private float DrawingHeight;
        /// <summary>
        /// The image's size on screen at the current zoom. It decides centring and whether panning
        /// is possible.
        /// </summary>
        private Size ActualDisplaySize;
        private double zoomFactor;
        private Point StartPoint;
        /// <summary>
        /// Set by Zoom and ViewOriginalSize and cleared by FitToWindow. While it is set,
        /// OnSizeChanged skips the refit.
        /// </summary>
        private bool InZoomMode;
        private bool Panable;
        /// <summary>
        /// The top-left of the visible region in image pixels, kept within the image by
        /// ValidateBoundaries.
        /// </summary>
        private PointF Position;
    }
}
