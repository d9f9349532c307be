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
    public class MainFormTests : TempFolderTests
    {
        // Runs the body on its own STA thread (Exit's quit message stays there) with a shown
        // frmMain, and rethrows whatever it throws on the test's thread.
        private static void WithMainForm(Action<frmMain> body)
        {
            using (FormsTestThread.FromTestFolder())
            {
                FormsTestThread.Run(() =>
                {
                    using (frmMain form = new frmMain())
                    {
                        form.Show();
                        Application.DoEvents();
                        body(form);
                    }
                });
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
                Assert.Null(Field<Page>(form, "page"));
                Assert.False(recognize.Enabled);

                Assert.Empty(Click(form, "OpenPage", null, monochrome));
                Page page = Field<Page>(form, "page");
                Image preview = Field<PAN_ImagePreviewer.PAN_ImagePreviewerControl>(form, "ImagePreviewer").Image;
                Assert.NotNull(page);
                Assert.Equal(new Size(16, 16), preview.Size);
                Assert.True(recognize.Enabled);

                Assert.Equal(new[] { "Khmer OCR" }, Click(form, "OpenPage", null, colour));
                Assert.Same(page, Field<Page>(form, "page"));
                Assert.Same(preview, Field<PAN_ImagePreviewer.PAN_ImagePreviewerControl>(form, "ImagePreviewer").Image);
            });
        }

        // The scanner stand-in reads the page from the file KHMEROCR_SCAN_IMAGE names and, unset,
        // cancels. A scan replaces an earlier Scan.bmp and is opened as Open does.
        [Fact]
        public void ScanSavesThePageAsScanBmpAndOpensIt()
        {
            string scanned = Bitmap("scanned.bmp", PixelFormat.Format1bppIndexed);
            string scan = Path.Combine(FormsTestThread.Folder, "Recognizers", "Scan.bmp");
            string variable = Environment.GetEnvironmentVariable("KHMEROCR_SCAN_IMAGE");
            File.WriteAllText(scan, "earlier");
            try
            {
                WithMainForm(form =>
                {
                    ToolStripMenuItem recognize = Field<ToolStripMenuItem>(form, "recognizeToolStripMenuItem");
                    PAN_ImagePreviewer.PAN_ImagePreviewerControl previewer = Field<PAN_ImagePreviewer.PAN_ImagePreviewerControl>(form, "ImagePreviewer");
                    Environment.SetEnvironmentVariable("KHMEROCR_SCAN_IMAGE", null);
                    Assert.Empty(Click(form, "scanToolStripMenuItem_Click"));
                    Assert.Equal("earlier", File.ReadAllText(scan));
                    Assert.Null(Field<Page>(form, "page"));
                    Assert.Null(previewer.Image);
                    Assert.False(recognize.Enabled);

                    Environment.SetEnvironmentVariable("KHMEROCR_SCAN_IMAGE", scanned);
                    Assert.Empty(Click(form, "scanToolStripMenuItem_Click"));
                    Assert.Equal(File.ReadAllBytes(scanned), File.ReadAllBytes(scan));
                    Assert.NotNull(Field<Page>(form, "page"));
                    Assert.Equal(new Size(16, 16), previewer.Image.Size);
                    Assert.True(recognize.Enabled);
                });
            }
            finally
            {
                Environment.SetEnvironmentVariable("KHMEROCR_SCAN_IMAGE", variable);
                File.Delete(scan);
            }
        }

        // Cut, Copy, Paste, Delete, Select All and Clear as the Edit menu calls them. Paste is
        // enabled once Cut or Copy has filled the clipboard; Clear disables the exports.
        [Fact]
        public void EditCommandsChangeTheOutputBox()
        {
            WithMainForm(form =>
            {
                RichTextBox output = Field<RichTextBox>(form, "rtbOutput");
                output.Text = "abc def";
                Assert.False(Field<ToolStripMenuItem>(form, "pasteToolStripMenuItem").Enabled);
                output.Select(0, 3);
                Assert.Empty(Click(form, "cutToolStripMenuItem_Click"));
                Assert.Equal(" def", output.Text);
                Assert.True(Field<ToolStripMenuItem>(form, "pasteToolStripMenuItem").Enabled);
                output.Select(4, 0);
                Assert.Empty(Click(form, "pasteToolStripMenuItem_Click"));
                Assert.Equal(" defabc", output.Text);
                output.Select(1, 3);
                Assert.Empty(Click(form, "copyToolStripMenuItem_Click"));
                output.Select(0, 0);
                Assert.Empty(Click(form, "pasteToolStripMenuItem_Click"));
                Assert.Equal("def defabc", output.Text);
                output.Select(3, 4);
                Assert.Empty(Click(form, "deleteToolStripMenuItem_Click"));
                Assert.Equal("defabc", output.Text);
                Assert.Empty(Click(form, "selectAllToolStripMenuItem_Click"));
                Assert.Equal("defabc", output.SelectedText);
                Assert.True(Field<ToolStripMenuItem>(form, "toMSWord2003docToolStripMenuItem").Enabled);
                Assert.Empty(Click(form, "clearToolStripMenuItem_Click"));
                Assert.Equal("", output.Text);
                Assert.False(Field<ToolStripMenuItem>(form, "toMSWord2003docToolStripMenuItem").Enabled);
                Assert.False(Field<ToolStripMenuItem>(form, "toTextDocumenttxtToolStripMenuItem").Enabled);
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

        // The Word stand-in saves RTF: the box's font name and size (in half points), characters
        // past ASCII as \uN escapes, a line feed as \par.
        [Fact]
        public void WordExportWritesTheTextInTheBoxFont()
        {
            string path = Path.Combine(this.dir, "out.doc");
            string font = null;
            WithMainForm(form =>
            {
                RichTextBox output = Field<RichTextBox>(form, "rtbOutput");
                output.Text = "k\u00B8\n\u1781";
                font = output.Font.Name + @";}}\f0\fs" + (int) Math.Round(output.Font.Size * 2) + " ";
                List<string> captions = Click(form, "toMSWord2003docToolStripMenuItem_Click", () => Field<SaveFileDialog>(form, "saveFileDialog1").FileName = path);
                Assert.Equal(new[] { "Save As", "Khmer OCR" }, captions);
            });
            string rtf = File.ReadAllText(path);
            Assert.Contains(font, rtf);
            Assert.EndsWith(" k\\u184?\\par\r\n\\u6017?}", rtf);
        }

        // The print dialog is cancelled, then the document the handler made is printed to a
        // preview: each page holds as many lines as fit within the margin height.
        [Fact]
        public void PrintSpreadsTheLinesOverPagesByTheMarginHeight()
        {
            WithMainForm(form =>
            {
                Field<RichTextBox>(form, "rtbOutput").Text = string.Join("\n", Enumerable.Range(1, 100));
                Assert.Equal(new[] { "Print" }, Click(form, "printToolStripMenuItem_Click"));
                TextPrintDocument document = Field<TextPrintDocument>(form, "printDoc");
                int perPage = 0;
                document.PrintPage += (sender, e) => perPage = (int) Math.Floor(e.MarginBounds.Height / document.PrintFont.GetHeight(e.Graphics));
                PreviewPrintController preview = new PreviewPrintController();
                document.PrintController = preview;
                document.Print();
                Assert.InRange(perPage, 2, 99);
                Assert.Equal((100 + perPage - 1) / perPage, preview.GetPreviewPageInfo().Length);
            });
        }

        // View > Text Box (and the context menu's Hide this TextBox) and View > Status Bar hide,
        // then show again.
        [Fact]
        public void ViewHidesAndShowsTheTextBoxAndTheStatusBar()
        {
            WithMainForm(form =>
            {
                foreach (bool hidden in new[] { true, false })
                {
                    Assert.Empty(Click(form, "TextBoxToolStripMenuItem_Click"));
                    Assert.Empty(Click(form, "StatusBarToolStripMenuItem_Click"));
                    Assert.Equal(hidden, Field<SplitContainer>(form, "splitContainer1").Panel2Collapsed);
                    Assert.Equal(!hidden, Field<StatusStrip>(form, "statusStrip1").Visible);
                }
            });
        }

        [Fact]
        public void ExitRemovesTheWorkingFiles()
        {
            string recognizers = Path.Combine(FormsTestThread.Folder, "Recognizers");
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
