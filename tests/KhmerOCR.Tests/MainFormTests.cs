namespace KhmerOCR.Tests
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Drawing.Printing;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Windows.Forms;
    using Xunit;

    [CollectionDefinition("MainForm", DisableParallelization = true)]
    public class MainFormCollection
    {
    }

    /// <summary>
    /// frmMain's jobs as its menus run them: a real, shown frmMain under Xvfb, started as if from the
    /// test folder, where the build puts the Recognizers tables that Initialize reads. Each dialog
    /// or message box a handler opens is answered by closing it, as Cancel would.
    /// </summary>
    [Collection("MainForm")]
    public class MainFormTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "MainFormTests" + Guid.NewGuid().ToString("N"));

        public MainFormTests()
        {
            Directory.CreateDirectory(this.dir);
        }

        public void Dispose()
        {
            Directory.Delete(this.dir, true);
        }

        // Mono's own export: replaces the command line that Application.StartupPath reads, which
        // under dotnet test names the SDK's test host.
        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        private static string StartupPath => AppDomain.CurrentDomain.BaseDirectory;

        // Runs the body on its own STA thread (Exit's quit message stays there) with a shown
        // frmMain, and rethrows whatever it throws on the test's thread.
        private static void WithMainForm(Action<frmMain> body)
        {
            Exception error = null;
            string[] args = Environment.GetCommandLineArgs();
            string[] moved = (string[]) args.Clone();
            moved[0] = Path.Combine(StartupPath, Path.GetFileName(args[0]));
            mono_runtime_set_main_args(moved.Length, moved);
            Thread thread = new Thread(() =>
            {
                try
                {
                    using (frmMain form = new frmMain())
                    {
                        form.Show();
                        Application.DoEvents();
                        body(form);
                    }
                }
                catch (Exception e)
                {
                    error = e;
                }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            mono_runtime_set_main_args(args.Length, args);
            if (error != null)
            {
                ExceptionDispatchInfo.Capture(error).Throw();
            }
        }

        // Calls a handler of frmMain as its menu item does. Every dialog or message box that opens
        // meanwhile is closed after 'answer' runs; their captions come back in order.
        private static List<string> Click(frmMain form, string handler, Action answer = null, params object[] args)
        {
            List<string> captions = new List<string>();
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().Where(open => open != form && open.Visible).ToArray())
                {
                    captions.Add(open.Text);
                    answer?.Invoke();
                    open.Close();
                }
            };
            timer.Start();
            try
            {
                typeof(frmMain).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, args.Length > 0 ? args : new object[] { null, EventArgs.Empty });
            }
            catch (TargetInvocationException e)
            {
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            }
            finally
            {
                timer.Dispose();
            }
            return captions;
        }

        private static T Field<T>(frmMain form, string name)
        {
            return (T) typeof(frmMain).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
        }

        private string Bitmap(string name, PixelFormat format)
        {
            string path = Path.Combine(this.dir, name);
            using (Bitmap bitmap = new Bitmap(16, 16, format))
            {
                bitmap.Save(path, ImageFormat.Bmp);
            }
            return path;
        }

        // Past the open-file dialog: a monochrome bitmap becomes the page and the preview; any other
        // file is refused with a message, and the page and preview stay as they were.
        [Fact]
        public void OpenAcceptsAMonochromeBitmapAndRefusesAnyOther()
        {
            string monochrome = Bitmap("page.bmp", PixelFormat.Format1bppIndexed);
            string colour = Bitmap("colour.bmp", PixelFormat.Format32bppArgb);
            WithMainForm(form =>
            {
                ToolStripMenuItem recognize = Field<ToolStripMenuItem>(form, "recognizeToolStripMenuItem");
                Assert.Equal(new[] { "Khmer OCR" }, Click(form, "OpenPage", null, colour));
                Assert.Null(Field<Page>(form, "p"));
                Assert.False(recognize.Enabled);

                Assert.Empty(Click(form, "OpenPage", null, monochrome));
                Page page = Field<Page>(form, "p");
                Image preview = Field<PAN_ImagePreviewer.PAN_ImagePreviewerControl>(form, "ImagePreviewer").Image;
                Assert.NotNull(page);
                Assert.Equal(new Size(16, 16), preview.Size);
                Assert.True(recognize.Enabled);

                Assert.Equal(new[] { "Khmer OCR" }, Click(form, "OpenPage", null, colour));
                Assert.Same(page, Field<Page>(form, "p"));
                Assert.Same(preview, Field<PAN_ImagePreviewer.PAN_ImagePreviewerControl>(form, "ImagePreviewer").Image);
            });
        }

        [Fact]
        public void TextExportWritesEachLineFeedAsANewLine()
        {
            string path = Path.Combine(this.dir, "out.txt");
            WithMainForm(form =>
            {
                Field<RichTextBox>(form, "rtbOutput").Text = "a\nb\n\nc";
                List<string> captions = Click(form, "toTextDocumenttxtToolStripMenuItem_Click", () => Field<SaveFileDialog>(form, "saveFileDialog1").FileName = path);
                Assert.Equal(new[] { "Save As", "Khmer OCR" }, captions);
            });
            string nl = Environment.NewLine;
            Assert.Equal("a" + nl + "b" + nl + nl + "c", File.ReadAllText(path));
        }

        // The print dialog is cancelled, then the document the handler made is printed to a
        // preview: each page holds as many lines as start within the margin height.
        [Fact]
        public void PrintSpreadsTheLinesOverPagesByTheMarginHeight()
        {
            WithMainForm(form =>
            {
                Field<RichTextBox>(form, "rtbOutput").Text = string.Join("\n", Enumerable.Range(1, 100));
                Assert.Equal(new[] { "Print" }, Click(form, "printToolStripMenuItem_Click"));
                TextPrintDocument document = Field<TextPrintDocument>(form, "printDoc");
                int perPage = 0;
                document.PrintPage += (sender, e) => perPage = (int) Math.Ceiling(e.MarginBounds.Height / document.PrintFont.GetHeight(e.Graphics));
                PreviewPrintController preview = new PreviewPrintController();
                document.PrintController = preview;
                document.Print();
                Assert.InRange(perPage, 2, 99);
                Assert.Equal((100 + perPage - 1) / perPage, preview.GetPreviewPageInfo().Length);
            });
        }

        [Fact]
        public void ExitRemovesTheWorkingFiles()
        {
            string recognizers = Path.Combine(StartupPath, "Recognizers");
            string[] folders = { Path.Combine(recognizers, "Data"), Path.Combine(recognizers, "HTK", "Lab") };
            string[] files = { Path.Combine(recognizers, "Clean.bmp"), Path.Combine(recognizers, "Scan.bmp") };
            WithMainForm(form =>
            {
                foreach (string folder in folders)
                {
                    Directory.CreateDirectory(folder);
                    File.WriteAllText(Path.Combine(folder, "work.txt"), "");
                }
                foreach (string file in files)
                {
                    File.WriteAllText(file, "");
                }
                Assert.Empty(Click(form, "exitToolStripMenuItem_Click"));
            });
            Assert.False(folders.Any(Directory.Exists) || files.Any(File.Exists));
        }
    }
}
