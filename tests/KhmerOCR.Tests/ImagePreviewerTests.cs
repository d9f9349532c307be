/*
 * Each test builds a 300x200 PAN_ImagePreviewerControl inside a shown form on a thread of its own,
 * then acts on it and checks the panel's ZoomFactor and DrawingPosition and the two scroll bars.
 * The scroll bars only catch up when the panel paints, so the tests call Paint before reading the
 * bar values. Mouse input is faked by calling the panel's protected On* handlers through
 * reflection. The tests cover fitting an image to the window, zooming around the view centre, the
 * zoom limits, and panning by drag or by the bars.
 */
namespace KhmerOCR.Tests
{
    using PAN_ImagePreviewer;
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Forms;
    using Xunit;

    /// <summary>
    /// These tests show real forms and change shared Forms state such as cursors, so the collection
    /// does not run alongside other collections.
    /// </summary>
    [CollectionDefinition("ImagePreviewer", DisableParallelization = true)]
    public class ImagePreviewerCollection
    {
    }

    /// <summary>
    /// Drives PAN_ImagePreviewerControl (and the panel inside it) in a shown form under Xvfb. The
    /// previewer is 300x200, so the panel's client area is 300x200 too.
    /// </summary>
    [Collection("ImagePreviewer")]
    public class ImagePreviewerTests
    {
        // Runs the body on a thread of its own with the previewer in a shown form.
        private static void InForm(Action<PAN_ImagePreviewerControl> body)
        {
            FormsTestThread.Run(() =>
            {
                using (Form form = new Form())
                {
                    // The form is larger than the previewer, so the previewer keeps its 300x200
                    // size, which Centre and the expected zooms rely on.
                    form.ClientSize = new Size(400, 300);
                    PAN_ImagePreviewerControl previewer = new PAN_ImagePreviewerControl();
                    previewer.Size = new Size(300, 200);
                    form.Controls.Add(previewer);
                    form.Show();
                    // Handles the show and layout messages before the body touches the control.
                    Application.DoEvents();
                    body(previewer);
                }
            });
        }

        // Paints the panel now, which is when it raises IdentifyScrollPosition and the bars follow.
        private static void Paint(PAN_ImagePreviewerControl previewer)
        {
            // Refresh paints at once; DoEvents then handles any messages the paint queued.
            previewer.ImagePanelControl1.Refresh();
            Application.DoEvents();
        }

        private static void Raise(Control control, string method, EventArgs e)
        {
            // OnMouseDown and the other handlers are protected members of Control, so they are
            // found with NonPublic and called directly, with no real input.
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { e });
        }

        /// <summary>
        /// Single throws unless the previewer holds exactly one bar of that kind.
        /// </summary>
        private static HScrollBar HBar(PAN_ImagePreviewerControl previewer) => previewer.Controls.OfType<HScrollBar>().Single();

        private static VScrollBar VBar(PAN_ImagePreviewerControl previewer) => previewer.Controls.OfType<VScrollBar>().Single();

        // Centre of the visible part in image pixels; the bars round the position down to whole
        // pixels, hence the tolerance of one pixel where it is compared.
        private static PointF Centre(PAN_ImagePreviewerControl previewer)
        {
            double zoom = previewer.ImagePanelControl1.ZoomFactor;
            PointF position = previewer.ImagePanelControl1.DrawingPosition;
            // At zoom 1.1 and position (450, 300) this gives 450 + 300/1.1/2 ≈ 586.4 and 300 +
            // 200/1.1/2 ≈ 390.9.
            return new PointF((float) (position.X + 300 / zoom / 2), (float) (position.Y + 200 / zoom / 2));
        }

        [Fact]
        public void AnImageIsFittedToTheClientSizeWithTheBarsDisabled()
        {
            InForm(previewer =>
            {
                using (Bitmap wide = new Bitmap(600, 100))
                using (Bitmap tall = new Bitmap(150, 800))
                {
                    // A 600x100 image in 300x200 gives ratios 300/600 = 0.5 and 200/100 = 2, and
                    // the smaller one, 0.5, is used, so the whole image fits.
                    previewer.Image = wide;
                    Paint(previewer);
                    Assert.Equal(0.5, previewer.ImagePanelControl1.ZoomFactor, 6);
                    Assert.False(HBar(previewer).Enabled);
                    Assert.False(VBar(previewer).Enabled);
                    // The reference is kept so that its release can be checked after the next
                    // image replaces it.
                    Image shown = previewer.Image;
                    previewer.Image = tall;
                    // For 150x800 the ratios are 2 and 200/800 = 0.25, so the zoom is 0.25.
                    Assert.Equal(0.25, previewer.ImagePanelControl1.ZoomFactor, 6);
                    // The panel's copy of the wide picture is released.
                    Assert.Throws<ArgumentException>(() => shown.Width);
                    previewer.ViewOriginalSize();
                    Assert.Equal(1.0, previewer.ImagePanelControl1.ZoomFactor);
                    previewer.FitToWindow();
                    Assert.Equal(0.25, previewer.ImagePanelControl1.ZoomFactor, 6);
                }
            });
        }

        [Fact]
        public void ZoomInAndOutKeepTheCentreAndTheBarsFollow()
        {
            InForm(previewer =>
            {
                using (Bitmap image = new Bitmap(1200, 800))
                {
                    previewer.Image = image;
                    // At original size a drawing position of (450, 300) shows as bar values of 450
                    // and 300.
                    previewer.ViewOriginalSize();
                    previewer.ImagePanelControl1.DrawingPosition = new PointF(450f, 300f);
                    Paint(previewer);
                    Assert.Equal(450, HBar(previewer).Value);
                    Assert.Equal(300, VBar(previewer).Value);
                    PointF centre = Centre(previewer);
                    previewer.ZoomIn();
                    Paint(previewer);
                    // One ZoomIn from 1.0 gives 1.1; the ZoomOut below then gives 1.1 × 0.9 =
                    // 0.99.
                    Assert.Equal(1.1, previewer.ImagePanelControl1.ZoomFactor, 6);
                    Assert.Equal(centre.X, Centre(previewer).X, 1.0);
                    Assert.Equal(centre.Y, Centre(previewer).Y, 1.0);
                    Assert.True(HBar(previewer).Enabled);
                    // The bar's Maximum is the image width in pixels at every zoom, and
                    // LargeChange is the visible width in image pixels: 300/1.1 ≈ 272.7, so 272,
                    // and 200/1.1 ≈ 181.8, so 181.
                    Assert.Equal(1200, HBar(previewer).Maximum);
                    Assert.Equal((int) (300 / 1.1), HBar(previewer).LargeChange);
                    Assert.Equal((int) (200 / 1.1), VBar(previewer).LargeChange);
                    // Each bar's value is the drawing position cut down to a whole pixel.
                    Assert.Equal((int) previewer.ImagePanelControl1.DrawingPosition.X, HBar(previewer).Value);
                    Assert.Equal((int) previewer.ImagePanelControl1.DrawingPosition.Y, VBar(previewer).Value);
                    centre = Centre(previewer);
                    previewer.ZoomOut();
                    Paint(previewer);
                    Assert.Equal(0.99, previewer.ImagePanelControl1.ZoomFactor, 6);
                    Assert.Equal(centre.X, Centre(previewer).X, 1.0);
                    Assert.Equal(centre.Y, Centre(previewer).Y, 1.0);
                    Assert.Equal((int) previewer.ImagePanelControl1.DrawingPosition.X, HBar(previewer).Value);
                    Assert.Equal((int) previewer.ImagePanelControl1.DrawingPosition.Y, VBar(previewer).Value);
                }
            });
        }

        [Fact]
        public void TheZoomFactorStaysWithin005And15()
        {
            InForm(previewer =>
            {
                using (Bitmap image = new Bitmap(1200, 800))
                {
                    previewer.Image = image;
                    // Setting 20 is held at the upper limit of 15, and ZoomIn at 15 stays at 15
                    // rather than going to 16.5.
                    previewer.ImagePanelControl1.ZoomFactor = 20.0;
                    Assert.Equal(15.0, previewer.ImagePanelControl1.ZoomFactor);
                    Paint(previewer);
                    previewer.ZoomIn();
                    Assert.Equal(15.0, previewer.ImagePanelControl1.ZoomFactor);
                    // Setting 0.01 is raised to the lower limit of 0.05, and ZoomOut there stays
                    // at 0.05.
                    previewer.ImagePanelControl1.ZoomFactor = 0.01;
                    Assert.Equal(0.05, previewer.ImagePanelControl1.ZoomFactor);
                    Paint(previewer);
                    previewer.ZoomOut();
                    Assert.Equal(0.05, previewer.ImagePanelControl1.ZoomFactor);
                }
            });
        }

        [Fact]
        public void PressAndDragOrTheBarsPanALargePicture()
        {
            // The using encloses the whole run, so the command line is set back after the form's
            // thread ends, even if it throws.
            using (FormsTestThread.FromTestFolder())
            {
                InForm(previewer =>
                {
                    using (Bitmap image = new Bitmap(1200, 800))
                    {
                        Control panel = previewer.ImagePanelControl1;
                        previewer.Image = image;
                        previewer.ViewOriginalSize();
                        Paint(previewer);
                        // Press loads Hand2.cur, hover and release load Hand1.cur from the program's
                        // folder.
                        Raise(panel, "OnMouseHover", EventArgs.Empty);
                        Raise(panel, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0));
                        // A press replaces the default cursor with the one loaded from Hand2.cur.
                        Assert.NotEqual(Cursors.Default, panel.Cursor);
                        Raise(panel, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, 60, 70, 0));
                        Raise(panel, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, 50, 50, 0));
                        Raise(panel, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0));
                        Paint(previewer);
                        // At zoom 1 a drag from (100, 100) to (50, 50) moves the view by press
                        // minus pointer, 50 in each direction, starting from (0, 0).
                        Assert.Equal(new PointF(50f, 50f), previewer.ImagePanelControl1.DrawingPosition);
                        Assert.Equal(50, HBar(previewer).Value);
                        Assert.Equal(50, VBar(previewer).Value);
                        // Setting a bar's Value moves DrawingPosition at once, with no paint, and
                        // each bar changes only its own axis.
                        HBar(previewer).Value = 200;
                        Assert.Equal(200f, previewer.ImagePanelControl1.DrawingPosition.X);
                        VBar(previewer).Value = 120;
                        Assert.Equal(new PointF(200f, 120f), previewer.ImagePanelControl1.DrawingPosition);
                    }
                });
            }
        }
    }
}
