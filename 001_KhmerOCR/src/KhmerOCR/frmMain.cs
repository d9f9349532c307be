/*
 * Main window of a Khmer OCR tool. It runs recognition of the current page image on a
 * BackgroundWorker, shows the resulting text in an editable rich text box, and exports that text
 * to a Word .doc, a .txt file or a printer. A recognition run goes from
 * recognizeToolStripMenuItem_Click to backgroundWorker1_DoWork, which cleans, segments and
 * recognizes `page`; progress goes to the status-bar progress bar, and
 * backgroundWorker1_RunWorkerCompleted writes the page text into rtbOutput. Whether each menu item
 * and button is enabled is kept in step by the TextChanged and SelectionChanged handlers,
 * SetComponentStatus and SetStatusOnPreviewChanged. The Exit path calls Deinitializing, which
 * deletes the working files under the Recognizers folder and disposes the recognition objects.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using PAN_ImagePreviewer;

using Word = Microsoft.Office.Interop.Word;

namespace KhmerOCR
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Recognition starts only when this path names an existing file;
        /// recognizeToolStripMenuItem_Click does nothing otherwise.
        /// </summary>
        private string fileName;
        private FileInfo fileInfo;
        /// <summary>
        /// The page that the worker cleans, segments and recognizes, and whose GetFullText fills
        /// rtbOutput when a run ends; Deinitializing disposes it.
        /// </summary>
        private Page page;
        private int FrameSizeX;
        private int FrameSizeY;
        /// <summary>
        /// Deinitializing disposes the members of this object that implement IDisposable, and then
        /// the object itself.
        /// </summary>
        private Prerequisite prerequisite;
        /// <summary>
        /// Built by Page Setup, or by Print when no page setup has been done; Print reuses
        /// whichever instance is current.
        /// </summary>
        private TextPrintDocument printDoc;
        private ToolStripMenuItem aboutToolStripMenuItem;
        private ToolStripMenuItem helpToolStripMenuItem;
        private ToolStripMenuItem clearToolStripMenuItem;
        private MenuStrip menuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem;
        private ToolStripMenuItem openToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem1;
        private ToolStripMenuItem scanToolStripMenuItem;
        private ToolStripMenuItem editToolStripMenuItem;
        private OpenFileDialog openFileDialog1;
        private ToolStripMenuItem ExportToToolStripMenuItem;
        private ToolStripMenuItem toMSWord2003docToolStripMenuItem;
        private ToolStripMenuItem toTextDocumenttxtToolStripMenuItem;
        private RichTextBox rtbOutput;
        private SplitContainer splitContainer1;
        private ToolStripSeparator toolStripMenuItem2;
        private ToolStripMenuItem exitToolStripMenuItem;
        private SaveFileDialog saveFileDialog1;
        private ToolStripMenuItem oCRToolStripMenuItem;
        private ToolStripMenuItem recognizeToolStripMenuItem;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        private ToolStripButton toolStripButtonOpen;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton toolStripButtonScan;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton toolStripButtonRecognize;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripButton toolStripButtonExp2Word;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripButton toolStripButtonExp2Txt;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripButton toolStripButtonExit;
        private ToolStrip toolStrip2;
        private ToolStripContainer toolStripContainer1;
        private StatusStrip statusStrip1;
        private ToolStripProgressBar toolStripProgressBar1;
        private ToolStripStatusLabel toolStripStatusLabel1;
        private ToolStripStatusLabel toolStripStatusLabel2;
        private ToolStripMenuItem cutToolStripMenuItem;
        private ToolStripMenuItem copyToolStripMenuItem;
        private ToolStripMenuItem pasteToolStripMenuItem;
        private ToolStripMenuItem selectAllToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem4;
        private ToolStripSeparator toolStripMenuItem3;
        private ToolStripButton toolStripButtonCut;
        private ToolStripButton toolStripButtonCopy;
        private ToolStripButton toolStripButtonPaste;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem viewToolStripMenuItem;
        private ToolStripButton toolStripButtonZoomIn;
        private ToolStripButton toolStripButtonZoomOut;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripMenuItem clearPreviewToolStripMenuItem;
        private ToolStripButton toolStripButtonPrint;
        private ToolStripMenuItem printToolStripMenuItem;
        private PrintDialog printDialog1;
        private PageSetupDialog pageSetupDialog1;
        private ToolStripMenuItem pageSetupToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem5;
        private ContextMenuStrip cmsRichTextBox;
        private ToolStripMenuItem toolStripMenuItemInCMSCut;
        private ToolStripMenuItem toolStripMenuItemInCMSCopy;
        private ToolStripMenuItem toolStripMenuItemInCMSPaste;
        private ToolStripMenuItem toolStripMenuItemInCMSDelete;
        private ToolStripMenuItem toolStripMenuItemInCMSSelectAll;
        private ToolStripSeparator toolStripSeparator8;
        private ToolStripSeparator toolStripSeparator9;
        private ToolStripSeparator toolStripSeparator10;
        private ToolStripMenuItem toolStripMenuItemInCMSHideTextBox;
        private ToolStripMenuItem toolStripMenuItemInCMSClear;
        private ToolStripMenuItem deleteToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem6;
        private ToolStripMenuItem TextBoxToolStripMenuItem;
        private Panel panel1;
        private ToolStrip toolStripImagePreviewer;
        private ToolStripButton tsbViewOriginalSize;
        private ToolStripLabel toolStripLabel1;
        private ToolStripButton tsbFitToWindow;
        private ToolStripLabel toolStripLabel2;
        private ToolStripButton tsbZoomIn;
        private ToolStripLabel toolStripLabel3;
        private ToolStripButton tsbZoomOut;
        protected PAN_ImagePreviewerControl ImagePreviewer;
        private ToolStripMenuItem StatusBarToolStripMenuItem;
        private ToolStripMenuItem imageToolStripMenuItem;
        private ToolStripMenuItem viewOriginalSizeToolStripMenuItem;
        private ToolStripMenuItem fitToWindowToolStripMenuItem;
        private ToolStripMenuItem zoomInToolStripMenuItem;
        private ToolStripMenuItem zoomOutToolStripMenuItem;
        private NotifyIcon notifyIcon1;
        private ToolStripMenuItem FormatToolStripMenuItem;
        private ToolStripMenuItem fontToolStripMenuItem;
        private FontDialog fontDialog1;
        private ToolStripButton toolStripButtonFont;
        private ToolStripSeparator toolStripSeparator11;
        /// <summary>
        /// Owner of cmsRichTextBox and notifyIcon1, which are created with this container;
        /// DisposeComponents releases it.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// The steps must run in this order: InitializeComponent creates every control and the
        /// worker before the later calls attach events to them or change their Enabled state. If
        /// any step throws, `initialized` stays false, so the finally block disposes the form base
        /// before the exception leaves the constructor.
        /// </summary>
        public frmMain()
        {
            bool initialized = false;
            try
            {
                InitializeComponent();
                InitializeBackgroundWorker();
                disableComponents();
                Initialize();
                initialized = true;
            }
            finally
            {
                if (!initialized)
                {
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Guards against a null container, which happens when construction failed before the
        /// container was assigned.
        /// </summary>
        private void DisposeComponents()
        {
            if (components != null)
            {
                components.Dispose();
            }
        }

        // Initialize Component
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmMain));
            aboutToolStripMenuItem = new ToolStripMenuItem();
            helpToolStripMenuItem = new ToolStripMenuItem();
            clearToolStripMenuItem = new ToolStripMenuItem();
            menuStrip1 = new MenuStrip();
            fileToolStripMenuItem = new ToolStripMenuItem();
            openToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem1 = new ToolStripSeparator();
            scanToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem2 = new ToolStripSeparator();
            pageSetupToolStripMenuItem = new ToolStripMenuItem();
            printToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem5 = new ToolStripSeparator();
            exitToolStripMenuItem = new ToolStripMenuItem();
            editToolStripMenuItem = new ToolStripMenuItem();
            cutToolStripMenuItem = new ToolStripMenuItem();
            copyToolStripMenuItem = new ToolStripMenuItem();
            pasteToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem4 = new ToolStripSeparator();
            deleteToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem3 = new ToolStripSeparator();
            selectAllToolStripMenuItem = new ToolStripMenuItem();
            viewToolStripMenuItem = new ToolStripMenuItem();
            clearPreviewToolStripMenuItem = new ToolStripMenuItem();
            toolStripMenuItem6 = new ToolStripSeparator();
            TextBoxToolStripMenuItem = new ToolStripMenuItem();
            StatusBarToolStripMenuItem = new ToolStripMenuItem();
            imageToolStripMenuItem = new ToolStripMenuItem();
            viewOriginalSizeToolStripMenuItem = new ToolStripMenuItem();
            fitToWindowToolStripMenuItem = new ToolStripMenuItem();
            zoomInToolStripMenuItem = new ToolStripMenuItem();
            zoomOutToolStripMenuItem = new ToolStripMenuItem();
            oCRToolStripMenuItem = new ToolStripMenuItem();
            recognizeToolStripMenuItem = new ToolStripMenuItem();
            FormatToolStripMenuItem = new ToolStripMenuItem();
            fontToolStripMenuItem = new ToolStripMenuItem();
            ExportToToolStripMenuItem = new ToolStripMenuItem();
            toMSWord2003docToolStripMenuItem = new ToolStripMenuItem();
            toTextDocumenttxtToolStripMenuItem = new ToolStripMenuItem();
            openFileDialog1 = new OpenFileDialog();
            rtbOutput = new RichTextBox();
            cmsRichTextBox = new ContextMenuStrip(components);
            toolStripMenuItemInCMSCut = new ToolStripMenuItem();
            toolStripMenuItemInCMSCopy = new ToolStripMenuItem();
            toolStripMenuItemInCMSPaste = new ToolStripMenuItem();
            toolStripSeparator8 = new ToolStripSeparator();
            toolStripMenuItemInCMSDelete = new ToolStripMenuItem();
            toolStripMenuItemInCMSClear = new ToolStripMenuItem();
            toolStripSeparator9 = new ToolStripSeparator();
            toolStripMenuItemInCMSSelectAll = new ToolStripMenuItem();
            toolStripSeparator10 = new ToolStripSeparator();
            toolStripMenuItemInCMSHideTextBox = new ToolStripMenuItem();
            splitContainer1 = new SplitContainer();
            panel1 = new Panel();
            toolStripImagePreviewer = new ToolStrip();
            tsbViewOriginalSize = new ToolStripButton();
            toolStripLabel1 = new ToolStripLabel();
            tsbFitToWindow = new ToolStripButton();
            toolStripLabel2 = new ToolStripLabel();
            tsbZoomIn = new ToolStripButton();
            toolStripLabel3 = new ToolStripLabel();
            tsbZoomOut = new ToolStripButton();
            ImagePreviewer = new PAN_ImagePreviewerControl();
            saveFileDialog1 = new SaveFileDialog();
            backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            toolStripButtonOpen = new ToolStripButton();
            toolStripSeparator1 = new ToolStripSeparator();
            toolStripButtonScan = new ToolStripButton();
            toolStripSeparator2 = new ToolStripSeparator();
            toolStripButtonRecognize = new ToolStripButton();
            toolStripSeparator3 = new ToolStripSeparator();
            toolStripButtonExp2Word = new ToolStripButton();
            toolStripSeparator4 = new ToolStripSeparator();
            toolStripButtonExp2Txt = new ToolStripButton();
            toolStripSeparator5 = new ToolStripSeparator();
            toolStripButtonExit = new ToolStripButton();
            toolStrip2 = new ToolStrip();
            toolStripButtonPrint = new ToolStripButton();
            toolStripSeparator6 = new ToolStripSeparator();
            toolStripButtonCut = new ToolStripButton();
            toolStripButtonCopy = new ToolStripButton();
            toolStripButtonPaste = new ToolStripButton();
            toolStripSeparator7 = new ToolStripSeparator();
            toolStripButtonFont = new ToolStripButton();
            toolStripSeparator11 = new ToolStripSeparator();
            toolStripButtonZoomIn = new ToolStripButton();
            toolStripButtonZoomOut = new ToolStripButton();
            toolStripContainer1 = new ToolStripContainer();
            statusStrip1 = new StatusStrip();
            toolStripStatusLabel1 = new ToolStripStatusLabel();
            toolStripStatusLabel2 = new ToolStripStatusLabel();
            toolStripProgressBar1 = new ToolStripProgressBar();
            printDialog1 = new PrintDialog();
            pageSetupDialog1 = new PageSetupDialog();
            notifyIcon1 = new NotifyIcon(components);
            fontDialog1 = new FontDialog();
            menuStrip1.SuspendLayout();
            cmsRichTextBox.SuspendLayout();
            splitContainer1.Panel1.SuspendLayout();
            splitContainer1.Panel2.SuspendLayout();
            splitContainer1.SuspendLayout();
            panel1.SuspendLayout();
            toolStripImagePreviewer.SuspendLayout();
            toolStrip2.SuspendLayout();
            toolStripContainer1.BottomToolStripPanel.SuspendLayout();
            toolStripContainer1.ContentPanel.SuspendLayout();
            toolStripContainer1.TopToolStripPanel.SuspendLayout();
            toolStripContainer1.SuspendLayout();
            statusStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // aboutToolStripMenuItem
            // 
            aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            aboutToolStripMenuItem.Size = new Size(0xac, 0x16);
            aboutToolStripMenuItem.Text = "&About Khmer OCR";
            aboutToolStripMenuItem.Click += new EventHandler(aboutToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            helpToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { aboutToolStripMenuItem });
            helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            helpToolStripMenuItem.Size = new Size(40, 20);
            helpToolStripMenuItem.Text = "&Help";
            // 
            // clearToolStripMenuItem
            // 
            clearToolStripMenuItem.Name = "clearToolStripMenuItem";
            clearToolStripMenuItem.Size = new Size(0xa7, 0x16);
            clearToolStripMenuItem.Text = "C&lear";
            clearToolStripMenuItem.Click += new EventHandler(clearToolStripMenuItem_Click);
            // 
            // menuStrip1
            // 
            menuStrip1.Dock = DockStyle.None;
            menuStrip1.Items.AddRange(new ToolStripItem[] { fileToolStripMenuItem, editToolStripMenuItem, viewToolStripMenuItem, imageToolStripMenuItem, oCRToolStripMenuItem, FormatToolStripMenuItem, ExportToToolStripMenuItem, helpToolStripMenuItem });
            menuStrip1.Location = new Point(0, 0);
            menuStrip1.Name = "menuStrip1";
            menuStrip1.Size = new Size(0x307, 0x18);
            menuStrip1.TabIndex = 6;
            menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            fileToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { openToolStripMenuItem, toolStripMenuItem1, scanToolStripMenuItem, toolStripMenuItem2, pageSetupToolStripMenuItem, printToolStripMenuItem, toolStripMenuItem5, exitToolStripMenuItem });
            fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            fileToolStripMenuItem.Size = new Size(0x23, 0x14);
            fileToolStripMenuItem.Text = "&File";
            // 
            // openToolStripMenuItem
            // 
            openToolStripMenuItem.Image = (Image)resources.GetObject("openToolStripMenuItem.Image");
            openToolStripMenuItem.Name = "openToolStripMenuItem";
            openToolStripMenuItem.ShortcutKeys = Keys.O | Keys.Control;
            openToolStripMenuItem.Size = new Size(0xbf, 0x16);
            openToolStripMenuItem.Text = "&Open";
            openToolStripMenuItem.Click += new EventHandler(openToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            toolStripMenuItem1.Name = "toolStripMenuItem1";
            toolStripMenuItem1.Size = new Size(0xbc, 6);
            // 
            // scanToolStripMenuItem
            // 
            scanToolStripMenuItem.Image = (Image)resources.GetObject("scanToolStripMenuItem.Image");
            scanToolStripMenuItem.Name = "scanToolStripMenuItem";
            scanToolStripMenuItem.ShortcutKeys = Keys.S | Keys.Control;
            scanToolStripMenuItem.Size = new Size(0xbf, 0x16);
            scanToolStripMenuItem.Text = "&Scan";
            scanToolStripMenuItem.Click += new EventHandler(scanToolStripMenuItem_Click);
            // 
            // toolStripMenuItem2
            // 
            toolStripMenuItem2.Name = "toolStripMenuItem2";
            toolStripMenuItem2.Size = new Size(0xbc, 6);
            // 
            // pageSetupToolStripMenuItem
            // 
            pageSetupToolStripMenuItem.Name = "pageSetupToolStripMenuItem";
            pageSetupToolStripMenuItem.ShortcutKeys = Keys.G | Keys.Control;
            pageSetupToolStripMenuItem.Size = new Size(0xbf, 0x16);
            pageSetupToolStripMenuItem.Text = "Page Set&up...";
            pageSetupToolStripMenuItem.Click += new EventHandler(pageSetupToolStripMenuItem_Click);
            // 
            // printToolStripMenuItem
            // 
            printToolStripMenuItem.Image = (Image)resources.GetObject("printToolStripMenuItem.Image");
            printToolStripMenuItem.Name = "printToolStripMenuItem";
            printToolStripMenuItem.ShortcutKeys = Keys.P | Keys.Control;
            printToolStripMenuItem.Size = new Size(0xbf, 0x16);
            printToolStripMenuItem.Text = "&Print...";
            printToolStripMenuItem.Click += new EventHandler(printToolStripMenuItem_Click);
            // 
            // toolStripMenuItem5
            // 
            toolStripMenuItem5.Name = "toolStripMenuItem5";
            toolStripMenuItem5.Size = new Size(0xbc, 6);
            // 
            // exitToolStripMenuItem
            // 
            exitToolStripMenuItem.Image = (Image)resources.GetObject("exitToolStripMenuItem.Image");
            exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            exitToolStripMenuItem.ShortcutKeys = Keys.F4 | Keys.Alt;
            exitToolStripMenuItem.Size = new Size(0xbf, 0x16);
            exitToolStripMenuItem.Text = "E&xit";
            exitToolStripMenuItem.Click += new EventHandler(exitToolStripMenuItem_Click);
            // 
            // editToolStripMenuItem
            // 
            editToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { cutToolStripMenuItem, copyToolStripMenuItem, pasteToolStripMenuItem, toolStripMenuItem4, deleteToolStripMenuItem, clearToolStripMenuItem, toolStripMenuItem3, selectAllToolStripMenuItem });
            editToolStripMenuItem.Name = "editToolStripMenuItem";
            editToolStripMenuItem.Size = new Size(0x25, 0x14);
            editToolStripMenuItem.Text = "&Edit";
            // 
            // cutToolStripMenuItem
            // 
            cutToolStripMenuItem.Image = (Image)resources.GetObject("cutToolStripMenuItem.Image");
            cutToolStripMenuItem.Name = "cutToolStripMenuItem";
            cutToolStripMenuItem.ShortcutKeys = Keys.X | Keys.Control;
            cutToolStripMenuItem.Size = new Size(0xa7, 0x16);
            cutToolStripMenuItem.Text = "C&ut";
            cutToolStripMenuItem.Click += new EventHandler(cutToolStripMenuItem_Click);
            // 
            // copyToolStripMenuItem
            // 
            copyToolStripMenuItem.Image = (Image)resources.GetObject("copyToolStripMenuItem.Image");
            copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            copyToolStripMenuItem.ShortcutKeys = Keys.C | Keys.Control;
            copyToolStripMenuItem.Size = new Size(0xa7, 0x16);
            copyToolStripMenuItem.Text = "&Copy";
            copyToolStripMenuItem.Click += new EventHandler(copyToolStripMenuItem_Click);
            // 
            // pasteToolStripMenuItem
            // 
            pasteToolStripMenuItem.Image = (Image)resources.GetObject("pasteToolStripMenuItem.Image");
            pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
            pasteToolStripMenuItem.ShortcutKeys = Keys.V | Keys.Control;
            pasteToolStripMenuItem.Size = new Size(0xa7, 0x16);
            pasteToolStripMenuItem.Text = "&Paste";
            pasteToolStripMenuItem.Click += new EventHandler(pasteToolStripMenuItem_Click);
            // 
            // toolStripMenuItem4
            // 
            toolStripMenuItem4.Name = "toolStripMenuItem4";
            toolStripMenuItem4.Size = new Size(0xa4, 6);
            // 
            // deleteToolStripMenuItem
            // 
            deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            deleteToolStripMenuItem.Size = new Size(0xa7, 0x16);
            deleteToolStripMenuItem.Text = "&Delete";
            deleteToolStripMenuItem.Click += new EventHandler(deleteToolStripMenuItem_Click);
            // 
            // toolStripMenuItem3
            // 
            toolStripMenuItem3.Name = "toolStripMenuItem3";
            toolStripMenuItem3.Size = new Size(0xa4, 6);
            // 
            // selectAllToolStripMenuItem
            // 
            selectAllToolStripMenuItem.Name = "selectAllToolStripMenuItem";
            selectAllToolStripMenuItem.ShortcutKeys = Keys.A | Keys.Control;
            selectAllToolStripMenuItem.Size = new Size(0xa7, 0x16);
            selectAllToolStripMenuItem.Text = "&Select All";
            selectAllToolStripMenuItem.Click += new EventHandler(selectAllToolStripMenuItem_Click);
            // 
            // viewToolStripMenuItem
            // 
            viewToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { clearPreviewToolStripMenuItem, toolStripMenuItem6, TextBoxToolStripMenuItem, StatusBarToolStripMenuItem });
            viewToolStripMenuItem.Name = "viewToolStripMenuItem";
            viewToolStripMenuItem.Size = new Size(0x29, 0x14);
            viewToolStripMenuItem.Text = "&View";
            // 
            // clearPreviewToolStripMenuItem
            // 
            clearPreviewToolStripMenuItem.Name = "clearPreviewToolStripMenuItem";
            clearPreviewToolStripMenuItem.Size = new Size(0x97, 0x16);
            clearPreviewToolStripMenuItem.Text = "&Clear Preview";
            clearPreviewToolStripMenuItem.Click += new EventHandler(clearPreviewToolStripMenuItem_Click);
            // 
            // toolStripMenuItem6
            // 
            toolStripMenuItem6.Name = "toolStripMenuItem6";
            toolStripMenuItem6.Size = new Size(0x94, 6);
            // 
            // TextBoxToolStripMenuItem
            // 
            TextBoxToolStripMenuItem.Checked = true;
            TextBoxToolStripMenuItem.CheckState = CheckState.Checked;
            TextBoxToolStripMenuItem.Name = "TextBoxToolStripMenuItem";
            TextBoxToolStripMenuItem.Size = new Size(0x97, 0x16);
            TextBoxToolStripMenuItem.Text = "&TextBox";
            TextBoxToolStripMenuItem.CheckedChanged += new EventHandler(TextBoxToolStripMenuItem_CheckedChanged);
            TextBoxToolStripMenuItem.Click += new EventHandler(TextBoxToolStripMenuItem_Click);
            // 
            // StatusBarToolStripMenuItem
            // 
            StatusBarToolStripMenuItem.Checked = true;
            StatusBarToolStripMenuItem.CheckState = CheckState.Checked;
            StatusBarToolStripMenuItem.Name = "StatusBarToolStripMenuItem";
            StatusBarToolStripMenuItem.Size = new Size(0x97, 0x16);
            StatusBarToolStripMenuItem.Text = "&StatusBar";
            StatusBarToolStripMenuItem.CheckedChanged += new EventHandler(StatusBarToolStripMenuItem_CheckedChanged);
            StatusBarToolStripMenuItem.Click += new EventHandler(StatusBarToolStripMenuItem_Click);
            // 
            // imageToolStripMenuItem
            // 
            imageToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { viewOriginalSizeToolStripMenuItem, fitToWindowToolStripMenuItem, zoomInToolStripMenuItem, zoomOutToolStripMenuItem });
            imageToolStripMenuItem.Name = "imageToolStripMenuItem";
            imageToolStripMenuItem.Size = new Size(0x31, 0x14);
            imageToolStripMenuItem.Text = "&Image";
            // 
            // viewOriginalSizeToolStripMenuItem
            // 
            viewOriginalSizeToolStripMenuItem.Image = (Image)resources.GetObject("viewOriginalSizeToolStripMenuItem.Image");
            viewOriginalSizeToolStripMenuItem.Name = "viewOriginalSizeToolStripMenuItem";
            viewOriginalSizeToolStripMenuItem.Size = new Size(0xa8, 0x16);
            viewOriginalSizeToolStripMenuItem.Text = "View Original Size";
            viewOriginalSizeToolStripMenuItem.Click += new EventHandler(tsbViewOriginalSize_Click);
            // 
            // fitToWindowToolStripMenuItem
            // 
            fitToWindowToolStripMenuItem.Image = (Image)resources.GetObject("fitToWindowToolStripMenuItem.Image");
            fitToWindowToolStripMenuItem.Name = "fitToWindowToolStripMenuItem";
            fitToWindowToolStripMenuItem.Size = new Size(0xa8, 0x16);
            fitToWindowToolStripMenuItem.Text = "Fit to Window";
            fitToWindowToolStripMenuItem.Click += new EventHandler(tsbFitToWindow_Click);
            // 
            // zoomInToolStripMenuItem
            // 
            zoomInToolStripMenuItem.Image = (Image)resources.GetObject("zoomInToolStripMenuItem.Image");
            zoomInToolStripMenuItem.Name = "zoomInToolStripMenuItem";
            zoomInToolStripMenuItem.Size = new Size(0xa8, 0x16);
            zoomInToolStripMenuItem.Text = "Zoom In";
            zoomInToolStripMenuItem.Click += new EventHandler(zoomInToolStripMenuItem_Click);
            // 
            // zoomOutToolStripMenuItem
            // 
            zoomOutToolStripMenuItem.Image = (Image)resources.GetObject("zoomOutToolStripMenuItem.Image");
            zoomOutToolStripMenuItem.Name = "zoomOutToolStripMenuItem";
            zoomOutToolStripMenuItem.Size = new Size(0xa8, 0x16);
            zoomOutToolStripMenuItem.Text = "Zoom Out";
            zoomOutToolStripMenuItem.Click += new EventHandler(zoomOutToolStripMenuItem_Click);
            // 
            // oCRToolStripMenuItem
            // 
            oCRToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { recognizeToolStripMenuItem });
            oCRToolStripMenuItem.Name = "oCRToolStripMenuItem";
            oCRToolStripMenuItem.Size = new Size(0x29, 0x14);
            oCRToolStripMenuItem.Text = "O&CR";
            // 
            // recognizeToolStripMenuItem
            // 
            recognizeToolStripMenuItem.Enabled = false;
            recognizeToolStripMenuItem.Image = (Image)resources.GetObject("recognizeToolStripMenuItem.Image");
            recognizeToolStripMenuItem.Name = "recognizeToolStripMenuItem";
            recognizeToolStripMenuItem.ShortcutKeys = Keys.R | Keys.Control;
            recognizeToolStripMenuItem.Size = new Size(0xad, 0x16);
            recognizeToolStripMenuItem.Text = "&Recognize";
            recognizeToolStripMenuItem.Click += new EventHandler(recognizeToolStripMenuItem_Click);
            // 
            // FormatToolStripMenuItem
            // 
            FormatToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { fontToolStripMenuItem });
            FormatToolStripMenuItem.Name = "FormatToolStripMenuItem";
            FormatToolStripMenuItem.Size = new Size(0x35, 0x14);
            FormatToolStripMenuItem.Text = "F&ormat";
            // 
            // fontToolStripMenuItem
            // 
            fontToolStripMenuItem.Image = (Image)resources.GetObject("fontToolStripMenuItem.Image");
            fontToolStripMenuItem.Name = "fontToolStripMenuItem";
            fontToolStripMenuItem.Size = new Size(0x77, 0x16);
            fontToolStripMenuItem.Text = "Font...";
            fontToolStripMenuItem.Click += new EventHandler(fontToolStripMenuItem_Click);
            // 
            // ExportToToolStripMenuItem
            // 
            ExportToToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { toMSWord2003docToolStripMenuItem, toTextDocumenttxtToolStripMenuItem });
            ExportToToolStripMenuItem.Name = "ExportToToolStripMenuItem";
            ExportToToolStripMenuItem.Size = new Size(0x41, 0x14);
            ExportToToolStripMenuItem.Text = "E&xport-to";
            // 
            // toMSWord2003docToolStripMenuItem
            // 
            toMSWord2003docToolStripMenuItem.Image = (Image)resources.GetObject("toMSWord2003docToolStripMenuItem.Image");
            toMSWord2003docToolStripMenuItem.Name = "toMSWord2003docToolStripMenuItem";
            toMSWord2003docToolStripMenuItem.ShortcutKeys = Keys.W | Keys.Control;
            toMSWord2003docToolStripMenuItem.Size = new Size(250, 0x16);
            toMSWord2003docToolStripMenuItem.Text = "To MS Word 2003 (*.doc)";
            toMSWord2003docToolStripMenuItem.Click += new EventHandler(toMSWord2003docToolStripMenuItem_Click);
            // 
            // toTextDocumenttxtToolStripMenuItem
            // 
            toTextDocumenttxtToolStripMenuItem.Image = (Image)resources.GetObject("toTextDocumenttxtToolStripMenuItem.Image");
            toTextDocumenttxtToolStripMenuItem.Name = "toTextDocumenttxtToolStripMenuItem";
            toTextDocumenttxtToolStripMenuItem.ShortcutKeys = Keys.T | Keys.Control;
            toTextDocumenttxtToolStripMenuItem.Size = new Size(250, 0x16);
            toTextDocumenttxtToolStripMenuItem.Text = "To Text Document (*.txt)";
            toTextDocumenttxtToolStripMenuItem.Click += new EventHandler(toTextDocumenttxtToolStripMenuItem_Click);
            // 
            // openFileDialog1
            // 
            openFileDialog1.FileName = "ofdFileBrowser";
            // 
            // rtbOutput
            // 
            rtbOutput.ContextMenuStrip = cmsRichTextBox;
            rtbOutput.Dock = DockStyle.Fill;
            rtbOutput.Font = new Font("Limon S1", 22f, FontStyle.Regular, GraphicsUnit.Point, 0);
            rtbOutput.ImeMode = ImeMode.NoControl;
            rtbOutput.Location = new Point(0, 0);
            rtbOutput.Name = "rtbOutput";
            rtbOutput.ScrollBars = RichTextBoxScrollBars.ForcedBoth;
            rtbOutput.Size = new Size(0x1d5, 0x187);
            rtbOutput.TabIndex = 1;
            rtbOutput.Text = "";
            rtbOutput.WordWrap = false;
            rtbOutput.SelectionChanged += new EventHandler(rtbOutput_SelectionChanged);
            rtbOutput.TextChanged += new EventHandler(rtbOutput_TextChanged);
            // 
            // cmsRichTextBox
            // 
            cmsRichTextBox.Items.AddRange(new ToolStripItem[] { toolStripMenuItemInCMSCut, toolStripMenuItemInCMSCopy, toolStripMenuItemInCMSPaste, toolStripSeparator8, toolStripMenuItemInCMSDelete, toolStripMenuItemInCMSClear, toolStripSeparator9, toolStripMenuItemInCMSSelectAll, toolStripSeparator10, toolStripMenuItemInCMSHideTextBox });
            cmsRichTextBox.Name = "cmsRichTextBox";
            cmsRichTextBox.Size = new Size(170, 0xb0);
            // 
            // toolStripMenuItemInCMSCut
            // 
            toolStripMenuItemInCMSCut.Image = (Image)resources.GetObject("toolStripMenuItemInCMSCut.Image");
            toolStripMenuItemInCMSCut.Name = "toolStripMenuItemInCMSCut";
            toolStripMenuItemInCMSCut.ShortcutKeys = Keys.X | Keys.Control;
            toolStripMenuItemInCMSCut.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSCut.Text = "Cut";
            toolStripMenuItemInCMSCut.Click += new EventHandler(cutToolStripMenuItem_Click);
            // 
            // toolStripMenuItemInCMSCopy
            // 
            toolStripMenuItemInCMSCopy.Image = (Image)resources.GetObject("toolStripMenuItemInCMSCopy.Image");
            toolStripMenuItemInCMSCopy.Name = "toolStripMenuItemInCMSCopy";
            toolStripMenuItemInCMSCopy.ShortcutKeys = Keys.C | Keys.Control;
            toolStripMenuItemInCMSCopy.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSCopy.Text = "Copy";
            toolStripMenuItemInCMSCopy.Click += new EventHandler(copyToolStripMenuItem_Click);
            // 
            // toolStripMenuItemInCMSPaste
            // 
            toolStripMenuItemInCMSPaste.Image = (Image)resources.GetObject("toolStripMenuItemInCMSPaste.Image");
            toolStripMenuItemInCMSPaste.Name = "toolStripMenuItemInCMSPaste";
            toolStripMenuItemInCMSPaste.ShortcutKeys = Keys.V | Keys.Control;
            toolStripMenuItemInCMSPaste.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSPaste.Text = "Paste";
            toolStripMenuItemInCMSPaste.Click += new EventHandler(pasteToolStripMenuItem_Click);
            // 
            // toolStripSeparator8
            // 
            toolStripSeparator8.Name = "toolStripSeparator8";
            toolStripSeparator8.Size = new Size(0xa6, 6);
            // 
            // toolStripMenuItemInCMSDelete
            // 
            toolStripMenuItemInCMSDelete.Name = "toolStripMenuItemInCMSDelete";
            toolStripMenuItemInCMSDelete.ShortcutKeys = Keys.Delete;
            toolStripMenuItemInCMSDelete.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSDelete.Text = "Delete";
            toolStripMenuItemInCMSDelete.Click += new EventHandler(deleteToolStripMenuItem_Click);
            // 
            // toolStripMenuItemInCMSClear
            // 
            toolStripMenuItemInCMSClear.Name = "toolStripMenuItemInCMSClear";
            toolStripMenuItemInCMSClear.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSClear.Text = "Clear";
            toolStripMenuItemInCMSClear.Click += new EventHandler(clearToolStripMenuItem_Click);
            // 
            // toolStripSeparator9
            // 
            toolStripSeparator9.Name = "toolStripSeparator9";
            toolStripSeparator9.Size = new Size(0xa6, 6);
            // 
            // toolStripMenuItemInCMSSelectAll
            // 
            toolStripMenuItemInCMSSelectAll.Name = "toolStripMenuItemInCMSSelectAll";
            toolStripMenuItemInCMSSelectAll.ShortcutKeys = Keys.A | Keys.Control;
            toolStripMenuItemInCMSSelectAll.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSSelectAll.Text = "Select All";
            toolStripMenuItemInCMSSelectAll.Click += new EventHandler(selectAllToolStripMenuItem_Click);
            // 
            // toolStripSeparator10
            // 
            toolStripSeparator10.Name = "toolStripSeparator10";
            toolStripSeparator10.Size = new Size(0xa6, 6);
            // 
            // toolStripMenuItemInCMSHideTextBox
            // 
            toolStripMenuItemInCMSHideTextBox.Name = "toolStripMenuItemInCMSHideTextBox";
            toolStripMenuItemInCMSHideTextBox.Size = new Size(0xa9, 0x16);
            toolStripMenuItemInCMSHideTextBox.Text = "Hide this TextBox";
            toolStripMenuItemInCMSHideTextBox.Click += new EventHandler(TextBoxToolStripMenuItem_Click);
            // 
            // splitContainer1
            // 
            splitContainer1.BackColor = SystemColors.Control;
            splitContainer1.Dock = DockStyle.Fill;
            splitContainer1.Location = new Point(0, 0);
            splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            splitContainer1.Panel1.AutoScroll = true;
            splitContainer1.Panel1.Controls.Add(panel1);
            splitContainer1.Panel1.Controls.Add(ImagePreviewer);
            // 
            // splitContainer1.Panel2
            // 
            splitContainer1.Panel2.Controls.Add(rtbOutput);
            splitContainer1.Size = new Size(0x307, 0x187);
            splitContainer1.SplitterDistance = 0x12e;
            splitContainer1.TabIndex = 9;
            // 
            // panel1
            // 
            panel1.BackColor = SystemColors.Control;
            panel1.Controls.Add(toolStripImagePreviewer);
            panel1.Dock = DockStyle.Bottom;
            panel1.Location = new Point(0, 360);
            panel1.Name = "panel1";
            panel1.Size = new Size(0x12e, 0x1f);
            panel1.TabIndex = 3;
            panel1.SizeChanged += new EventHandler(panel1_SizeChanged);
            // 
            // toolStripImagePreviewer
            // 
            toolStripImagePreviewer.Anchor = AnchorStyles.None;
            toolStripImagePreviewer.Dock = DockStyle.None;
            toolStripImagePreviewer.GripStyle = ToolStripGripStyle.Hidden;
            ToolStripItem[] items2 = new ToolStripItem[] { tsbViewOriginalSize, toolStripLabel1, tsbFitToWindow, toolStripLabel2, tsbZoomIn, toolStripLabel3, tsbZoomOut };
            toolStripImagePreviewer.Items.AddRange(items2);
            toolStripImagePreviewer.LayoutStyle = ToolStripLayoutStyle.Flow;
            toolStripImagePreviewer.Location = new Point(0x2b, 0);
            toolStripImagePreviewer.Name = "toolStripImagePreviewer";
            toolStripImagePreviewer.RenderMode = ToolStripRenderMode.System;
            toolStripImagePreviewer.Size = new Size(0xb5, 0x1f);
            toolStripImagePreviewer.TabIndex = 2;
            toolStripImagePreviewer.Text = "toolStrip1";
            // 
            // tsbViewOriginalSize
            // 
            tsbViewOriginalSize.DisplayStyle = ToolStripItemDisplayStyle.Image;
            tsbViewOriginalSize.Image = (Image)resources.GetObject("tsbViewOriginalSize.Image");
            tsbViewOriginalSize.ImageScaling = ToolStripItemImageScaling.None;
            tsbViewOriginalSize.ImageTransparentColor = Color.Magenta;
            tsbViewOriginalSize.Name = "tsbViewOriginalSize";
            tsbViewOriginalSize.Size = new Size(0x1c, 0x1c);
            tsbViewOriginalSize.Text = "toolStripButton1";
            tsbViewOriginalSize.ToolTipText = "Original Size";
            tsbViewOriginalSize.Click += new EventHandler(tsbViewOriginalSize_Click);
            // 
            // toolStripLabel1
            // 
            toolStripLabel1.Name = "toolStripLabel1";
            toolStripLabel1.Size = new Size(0x16, 13);
            toolStripLabel1.Text = "     ";
            // 
            // tsbFitToWindow
            // 
            tsbFitToWindow.DisplayStyle = ToolStripItemDisplayStyle.Image;
            tsbFitToWindow.Image = (Image)resources.GetObject("tsbFitToWindow.Image");
            tsbFitToWindow.ImageScaling = ToolStripItemImageScaling.None;
            tsbFitToWindow.ImageTransparentColor = Color.Magenta;
            tsbFitToWindow.Name = "tsbFitToWindow";
            tsbFitToWindow.Size = new Size(30, 0x1c);
            tsbFitToWindow.Text = "toolStripButton2";
            tsbFitToWindow.ToolTipText = "Fit to window";
            tsbFitToWindow.Click += new EventHandler(tsbFitToWindow_Click);
            // 
            // toolStripLabel2
            // 
            toolStripLabel2.Name = "toolStripLabel2";
            toolStripLabel2.Size = new Size(0x16, 13);
            toolStripLabel2.Text = "     ";
            // 
            // tsbZoomIn
            // 
            tsbZoomIn.DisplayStyle = ToolStripItemDisplayStyle.Image;
            tsbZoomIn.Image = (Image)resources.GetObject("tsbZoomIn.Image");
            tsbZoomIn.ImageScaling = ToolStripItemImageScaling.None;
            tsbZoomIn.ImageTransparentColor = Color.Magenta;
            tsbZoomIn.Name = "tsbZoomIn";
            tsbZoomIn.Size = new Size(0x1c, 0x1c);
            tsbZoomIn.Text = "toolStripButton3";
            tsbZoomIn.ToolTipText = "Zoom In";
            tsbZoomIn.Click += new EventHandler(zoomInToolStripMenuItem_Click);
            // 
            // toolStripLabel3
            // 
            toolStripLabel3.Name = "toolStripLabel3";
            toolStripLabel3.Size = new Size(0x16, 13);
            toolStripLabel3.Text = "     ";
            // 
            // tsbZoomOut
            // 
            tsbZoomOut.DisplayStyle = ToolStripItemDisplayStyle.Image;
            tsbZoomOut.Image = (Image)resources.GetObject("tsbZoomOut.Image");
            tsbZoomOut.ImageScaling = ToolStripItemImageScaling.None;
            tsbZoomOut.ImageTransparentColor = Color.Magenta;
            tsbZoomOut.Name = "tsbZoomOut";
            tsbZoomOut.Size = new Size(0x1c, 0x1c);
            tsbZoomOut.Text = "toolStripButton4";
            tsbZoomOut.ToolTipText = "Zoom Out";
            tsbZoomOut.Click += new EventHandler(zoomOutToolStripMenuItem_Click);
            // 
            // ImagePreviewer
            // 
            ImagePreviewer.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            ImagePreviewer.BackColor = SystemColors.Control;
            ImagePreviewer.BorderStyle = BorderStyle.Fixed3D;
            ImagePreviewer.Image = (Image)resources.GetObject("ImagePreviewer.Image");
            ImagePreviewer.Location = new Point(0, 0);
            ImagePreviewer.Name = "ImagePreviewer";
            ImagePreviewer.Size = new Size(300, 360);
            ImagePreviewer.TabIndex = 0;
            // 
            // backgroundWorker1
            // 
            backgroundWorker1.WorkerReportsProgress = true;
            backgroundWorker1.WorkerSupportsCancellation = true;
            // 
            // toolStripButtonOpen
            // 
            toolStripButtonOpen.Image = (Image)resources.GetObject("toolStripButtonOpen.Image");
            toolStripButtonOpen.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonOpen.ImageTransparentColor = Color.Magenta;
            toolStripButtonOpen.Name = "toolStripButtonOpen";
            toolStripButtonOpen.Size = new Size(0x25, 0x29);
            toolStripButtonOpen.Text = "Open";
            toolStripButtonOpen.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonOpen.Click += new EventHandler(openToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            toolStripSeparator1.Name = "toolStripSeparator1";
            toolStripSeparator1.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonScan
            // 
            toolStripButtonScan.Image = (Image)resources.GetObject("toolStripButtonScan.Image");
            toolStripButtonScan.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonScan.ImageTransparentColor = Color.Magenta;
            toolStripButtonScan.Name = "toolStripButtonScan";
            toolStripButtonScan.Size = new Size(0x22, 0x29);
            toolStripButtonScan.Text = "Scan";
            toolStripButtonScan.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonScan.Click += new EventHandler(scanToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            toolStripSeparator2.Name = "toolStripSeparator2";
            toolStripSeparator2.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonRecognize
            // 
            toolStripButtonRecognize.Enabled = false;
            toolStripButtonRecognize.Image = (Image)resources.GetObject("toolStripButtonRecognize.Image");
            toolStripButtonRecognize.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonRecognize.ImageTransparentColor = Color.Magenta;
            toolStripButtonRecognize.Name = "toolStripButtonRecognize";
            toolStripButtonRecognize.Size = new Size(60, 0x29);
            toolStripButtonRecognize.Text = "Recognize";
            toolStripButtonRecognize.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonRecognize.Click += new EventHandler(recognizeToolStripMenuItem_Click);
            // 
            // toolStripSeparator3
            // 
            toolStripSeparator3.Name = "toolStripSeparator3";
            toolStripSeparator3.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonExp2Word
            // 
            toolStripButtonExp2Word.Image = (Image)resources.GetObject("toolStripButtonExp2Word.Image");
            toolStripButtonExp2Word.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonExp2Word.ImageTransparentColor = Color.Magenta;
            toolStripButtonExp2Word.Name = "toolStripButtonExp2Word";
            toolStripButtonExp2Word.Size = new Size(0x56, 0x29);
            toolStripButtonExp2Word.Text = "Export to *.doc";
            toolStripButtonExp2Word.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonExp2Word.ToolTipText = "Export to Microsoft Word 2003 (*.doc)";
            toolStripButtonExp2Word.Click += new EventHandler(toolStripButtonExp2Word_Click);
            // 
            // toolStripSeparator4
            // 
            toolStripSeparator4.Name = "toolStripSeparator4";
            toolStripSeparator4.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonExp2Txt
            // 
            toolStripButtonExp2Txt.Image = (Image)resources.GetObject("toolStripButtonExp2Txt.Image");
            toolStripButtonExp2Txt.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonExp2Txt.ImageTransparentColor = Color.Magenta;
            toolStripButtonExp2Txt.Name = "toolStripButtonExp2Txt";
            toolStripButtonExp2Txt.Size = new Size(0x53, 0x29);
            toolStripButtonExp2Txt.Text = "Export to *.txt";
            toolStripButtonExp2Txt.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonExp2Txt.ToolTipText = "Export to Text Document (*.txt)";
            toolStripButtonExp2Txt.Click += new EventHandler(toolStripButtonExp2Txt_Click);
            // 
            // toolStripSeparator5
            // 
            toolStripSeparator5.Name = "toolStripSeparator5";
            toolStripSeparator5.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonExit
            // 
            toolStripButtonExit.Image = (Image)resources.GetObject("toolStripButtonExit.Image");
            toolStripButtonExit.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonExit.ImageTransparentColor = Color.Magenta;
            toolStripButtonExit.Name = "toolStripButtonExit";
            toolStripButtonExit.Size = new Size(0x1d, 0x29);
            toolStripButtonExit.Text = "Exit";
            toolStripButtonExit.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonExit.Click += new EventHandler(toolStripButtonExit_Click);
            // 
            // toolStrip2
            // 
            toolStrip2.Dock = DockStyle.None;
            ToolStripItem[] items3 = new ToolStripItem[] { toolStripButtonOpen, toolStripSeparator1, toolStripButtonScan, toolStripSeparator2, toolStripButtonPrint, toolStripSeparator6, toolStripButtonCut, toolStripButtonCopy, toolStripButtonPaste, toolStripSeparator3, toolStripButtonRecognize, toolStripSeparator7, toolStripButtonFont, toolStripSeparator11, toolStripButtonZoomIn, toolStripButtonZoomOut, toolStripSeparator4, toolStripButtonExp2Word, toolStripButtonExp2Txt, toolStripSeparator5, toolStripButtonExit };
            toolStrip2.Items.AddRange(items3);
            toolStrip2.Location = new Point(3, 0x18);
            toolStrip2.Name = "toolStrip2";
            toolStrip2.Size = new Size(0x299, 0x2c);
            toolStrip2.TabIndex = 7;
            toolStrip2.TabStop = true;
            toolStrip2.Text = "toolStrip2";
            // 
            // toolStripButtonPrint
            // 
            toolStripButtonPrint.Image = (Image)resources.GetObject("toolStripButtonPrint.Image");
            toolStripButtonPrint.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonPrint.ImageTransparentColor = Color.Magenta;
            toolStripButtonPrint.Name = "toolStripButtonPrint";
            toolStripButtonPrint.Size = new Size(0x21, 0x29);
            toolStripButtonPrint.Text = "Print";
            toolStripButtonPrint.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonPrint.Click += new EventHandler(printToolStripMenuItem_Click);
            // 
            // toolStripSeparator6
            // 
            toolStripSeparator6.Name = "toolStripSeparator6";
            toolStripSeparator6.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonCut
            // 
            toolStripButtonCut.Image = (Image)resources.GetObject("toolStripButtonCut.Image");
            toolStripButtonCut.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonCut.ImageTransparentColor = Color.Magenta;
            toolStripButtonCut.Name = "toolStripButtonCut";
            toolStripButtonCut.Size = new Size(0x1c, 0x29);
            toolStripButtonCut.Text = "Cut";
            toolStripButtonCut.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonCut.Click += new EventHandler(cutToolStripMenuItem_Click);
            // 
            // toolStripButtonCopy
            // 
            toolStripButtonCopy.Image = (Image)resources.GetObject("toolStripButtonCopy.Image");
            toolStripButtonCopy.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonCopy.ImageTransparentColor = Color.Magenta;
            toolStripButtonCopy.Name = "toolStripButtonCopy";
            toolStripButtonCopy.Size = new Size(0x24, 0x29);
            toolStripButtonCopy.Text = "Copy";
            toolStripButtonCopy.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonCopy.Click += new EventHandler(copyToolStripMenuItem_Click);
            // 
            // toolStripButtonPaste
            // 
            toolStripButtonPaste.Image = (Image)resources.GetObject("toolStripButtonPaste.Image");
            toolStripButtonPaste.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonPaste.ImageTransparentColor = Color.Magenta;
            toolStripButtonPaste.Name = "toolStripButtonPaste";
            toolStripButtonPaste.Size = new Size(0x26, 0x29);
            toolStripButtonPaste.Text = "Paste";
            toolStripButtonPaste.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonPaste.Click += new EventHandler(pasteToolStripMenuItem_Click);
            // 
            // toolStripSeparator7
            // 
            toolStripSeparator7.Name = "toolStripSeparator7";
            toolStripSeparator7.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonFont
            // 
            toolStripButtonFont.Image = (Image)resources.GetObject("toolStripButtonFont.Image");
            toolStripButtonFont.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonFont.ImageTransparentColor = Color.Magenta;
            toolStripButtonFont.Name = "toolStripButtonFont";
            toolStripButtonFont.Size = new Size(0x21, 0x29);
            toolStripButtonFont.Text = "Font";
            toolStripButtonFont.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonFont.Click += new EventHandler(toolStripButtonFont_Click);
            // 
            // toolStripSeparator11
            // 
            toolStripSeparator11.Name = "toolStripSeparator11";
            toolStripSeparator11.Size = new Size(6, 0x2c);
            // 
            // toolStripButtonZoomIn
            // 
            toolStripButtonZoomIn.Image = (Image)resources.GetObject("toolStripButtonZoomIn.Image");
            toolStripButtonZoomIn.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonZoomIn.ImageTransparentColor = Color.Magenta;
            toolStripButtonZoomIn.Name = "toolStripButtonZoomIn";
            toolStripButtonZoomIn.Size = new Size(50, 0x29);
            toolStripButtonZoomIn.Text = "Zoom In";
            toolStripButtonZoomIn.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonZoomIn.Click += new EventHandler(toolStripButtonZoomIn_Click);
            // 
            // toolStripButtonZoomOut
            // 
            toolStripButtonZoomOut.Image = (Image)resources.GetObject("toolStripButtonZoomOut.Image");
            toolStripButtonZoomOut.ImageScaling = ToolStripItemImageScaling.None;
            toolStripButtonZoomOut.ImageTransparentColor = Color.Magenta;
            toolStripButtonZoomOut.Name = "toolStripButtonZoomOut";
            toolStripButtonZoomOut.Size = new Size(0x3a, 0x29);
            toolStripButtonZoomOut.Text = "Zoom Out";
            toolStripButtonZoomOut.TextImageRelation = TextImageRelation.ImageAboveText;
            toolStripButtonZoomOut.Click += new EventHandler(toolStripButtonZoomOut_Click);
            // 
            // toolStripContainer1
            // 
            // 
            // toolStripContainer1.BottomToolStripPanel
            // 
            toolStripContainer1.BottomToolStripPanel.Controls.Add(statusStrip1);
            // 
            // toolStripContainer1.ContentPanel
            // 
            toolStripContainer1.ContentPanel.Controls.Add(splitContainer1);
            toolStripContainer1.ContentPanel.Size = new Size(0x307, 0x187);
            toolStripContainer1.Dock = DockStyle.Fill;
            toolStripContainer1.Location = new Point(0, 0);
            toolStripContainer1.Name = "toolStripContainer1";
            toolStripContainer1.Size = new Size(0x307, 0x1e1);
            toolStripContainer1.TabIndex = 10;
            toolStripContainer1.Text = "toolStripContainer1";
            // 
            // toolStripContainer1.TopToolStripPanel
            // 
            toolStripContainer1.TopToolStripPanel.Controls.Add(menuStrip1);
            toolStripContainer1.TopToolStripPanel.Controls.Add(toolStrip2);
            toolStripContainer1.TopToolStripPanel.RenderMode = ToolStripRenderMode.Professional;
            // 
            // statusStrip1
            // 
            statusStrip1.Dock = DockStyle.None;
            ToolStripItem[] items4 = new ToolStripItem[] { toolStripStatusLabel1, toolStripStatusLabel2, toolStripProgressBar1 };
            statusStrip1.Items.AddRange(items4);
            statusStrip1.Location = new Point(0, 0);
            statusStrip1.Name = "statusStrip1";
            statusStrip1.Size = new Size(0x307, 0x16);
            statusStrip1.TabIndex = 0;
            // 
            // toolStripStatusLabel1
            // 
            toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            toolStripStatusLabel1.Size = new Size(0x6d, 0x11);
            toolStripStatusLabel1.Text = "toolStripStatusLabel1";
            // 
            // toolStripStatusLabel2
            // 
            toolStripStatusLabel2.Name = "toolStripStatusLabel2";
            toolStripStatusLabel2.Size = new Size(0x225, 0x11);
            toolStripStatusLabel2.Spring = true;
            // 
            // toolStripProgressBar1
            // 
            toolStripProgressBar1.Name = "toolStripProgressBar1";
            toolStripProgressBar1.Size = new Size(100, 0x10);
            toolStripProgressBar1.Step = 1;
            // 
            // printDialog1
            // 
            printDialog1.UseEXDialog = true;
            // 
            // notifyIcon1
            // 
            notifyIcon1.BalloonTipIcon = ToolTipIcon.Info;
            notifyIcon1.BalloonTipTitle = "Khmer OCR";
            notifyIcon1.Visible = true;
            notifyIcon1.BalloonTipClicked += new EventHandler(notifyIcon1_BalloonTipClicked);
            // 
            // fontDialog1
            // 
            fontDialog1.Font = new Font("Limon R1", 21.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            // 
            // frmMain
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(0x307, 0x1e1);
            Controls.Add(toolStripContainer1);
            Name = "frmMain";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Khmer OCR";
            Load += new EventHandler(frmMain_Load);
            menuStrip1.ResumeLayout(false);
            menuStrip1.PerformLayout();
            cmsRichTextBox.ResumeLayout(false);
            splitContainer1.Panel1.ResumeLayout(false);
            splitContainer1.Panel2.ResumeLayout(false);
            splitContainer1.ResumeLayout(false);
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            toolStripImagePreviewer.ResumeLayout(false);
            toolStripImagePreviewer.PerformLayout();
            toolStrip2.ResumeLayout(false);
            toolStrip2.PerformLayout();
            toolStripContainer1.BottomToolStripPanel.ResumeLayout(false);
            toolStripContainer1.BottomToolStripPanel.PerformLayout();
            toolStripContainer1.ContentPanel.ResumeLayout(false);
            toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            toolStripContainer1.TopToolStripPanel.PerformLayout();
            toolStripContainer1.ResumeLayout(false);
            toolStripContainer1.PerformLayout();
            statusStrip1.ResumeLayout(false);
            statusStrip1.PerformLayout();
            ResumeLayout(false);
        }

        /// <summary>
        /// Wires the worker's three events to this form's handlers. Call it only once: a second
        /// call would attach each handler again, so every event would be handled twice.
        /// </summary>
        private void InitializeBackgroundWorker()
        {
            backgroundWorker1.DoWork += new System.ComponentModel.DoWorkEventHandler(backgroundWorker1_DoWork);
            backgroundWorker1.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(backgroundWorker1_RunWorkerCompleted);
            backgroundWorker1.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(backgroundWorker1_ProgressChanged);
        }

        /// <summary>
        /// Removes the temporary output of recognition and releases native-backed objects. The Exit
        /// menu item and the Exit toolbar button call this before Application.Exit; Dispose does
        /// not call it.
        /// </summary>
        private void Deinitializing()
        {
            string dataPath = Application.StartupPath + @"\Recognizers\Data";
            string labPath = Application.StartupPath + @"\Recognizers\HTK\Lab";
            if (Directory.Exists(dataPath))
            {
                // The recursive flag deletes the folder together with all its files and
                // subfolders, so any leftover data from runs is removed.
                Directory.Delete(dataPath, true);
            }
            if (Directory.Exists(labPath))
            {
                Directory.Delete(labPath, true);
            }
            string cleanFile = Application.StartupPath + @"\Recognizers\Clean.bmp";
            // Clean.bmp is written by backgroundWorker1_DoWork when the page contains noise;
            // deleting it here is possible because the preview was loaded from a memory copy of
            // the file.
            if (File.Exists(cleanFile))
            {
                File.Delete(cleanFile);
            }
            string scanFile = Application.StartupPath + @"\Recognizers\Scan.bmp";
            if (File.Exists(scanFile))
            {
                File.Delete(scanFile);
            }
            if (page != null)
            {
                page.Dispose();
            }
            // The `as IDisposable` test skips a member that is null or does not implement
            // IDisposable, so each Dispose call is reached only for disposable objects.
            IDisposable disposable = prerequisite.Code as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            disposable = prerequisite.Elim as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            disposable = prerequisite.IdDescription as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            disposable = prerequisite.Verif as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            // ParentSupport is cleared before the prerequisite object itself is disposed.
            prerequisite.ParentSupport = null;
            disposable = prerequisite as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            if (printDoc != null)
            {
                printDoc.Dispose();
            }
        }

        /// <summary>
        /// Reads a tab-separated key/value file and skips leading lines that start with '#'. An
        /// empty file gives an empty table. Hashtable.Add throws on a repeated key, and a data line
        /// without a tab throws when fields[1] is read.
        /// </summary>
        private Hashtable GetContent(string path)
        {
            Hashtable hashtable = new Hashtable();
            // The file is opened with FileMode.Open, so a missing path throws
            // FileNotFoundException to the caller.
            StreamReader reader = new StreamReader(File.Open(path, FileMode.Open));
            if (reader.Peek() != -1)
            {
                string line = reader.ReadLine();
                if (reader.Peek() != -1)
                {
                    // Reads past lines whose first character is '#'. The loop also stops when the
                    // reader reaches the end of the file.
                    while (true)
                    {
                        // line[0] throws on an empty line, so blank lines are not allowed among the
                        // leading comment lines.
                        if (line[0].ToString() != "#")
                        {
                            break;
                        }
                        line = reader.ReadLine();
                        if (reader.Peek() == -1)
                        {
                            break;
                        }
                    }
                }
                if (reader.Peek() != -1)
                {
                    do
                    {
                        line = reader.ReadLine();
                        // Only the first two tab-separated fields are used. For example, "ka\t12"
                        // stores the key "ka" with the value "12", and any further fields are
                        // ignored.
                        char[] separator = new char[] { '\t' };
                        string[] fields = line.Split(separator);
                        hashtable.Add(fields[0], fields[1]);
                    }
                    while (reader.Peek() != -1);
                }
            }
            reader.Close();
            return hashtable;
        }

        /// <summary>
        /// Enables the controls that need text to act on: both export commands, Clear and Select
        /// All, in the menus, on the toolbar and in the context menu. rtbOutput_TextChanged calls
        /// it when the box becomes non-empty.
        /// </summary>
        private void enableComponents()
        {
            toMSWord2003docToolStripMenuItem.Enabled = true;
            toTextDocumenttxtToolStripMenuItem.Enabled = true;
            clearToolStripMenuItem.Enabled = true;
            selectAllToolStripMenuItem.Enabled = true;
            toolStripButtonExp2Word.Enabled = true;
            toolStripButtonExp2Txt.Enabled = true;
            toolStripMenuItemInCMSClear.Enabled = true;
            toolStripMenuItemInCMSSelectAll.Enabled = true;
        }

        /// <summary>
        /// Counterpart of enableComponents. The constructor calls it, and so does
        /// rtbOutput_TextChanged whenever the box becomes empty.
        /// </summary>
        private void disableComponents()
        {
            toMSWord2003docToolStripMenuItem.Enabled = false;
            toTextDocumenttxtToolStripMenuItem.Enabled = false;
            clearToolStripMenuItem.Enabled = false;
            selectAllToolStripMenuItem.Enabled = false;
            toolStripButtonExp2Word.Enabled = false;
            toolStripButtonExp2Txt.Enabled = false;
            toolStripMenuItemInCMSClear.Enabled = false;
            toolStripMenuItemInCMSSelectAll.Enabled = false;
        }

        /// <summary>
        /// Passing false locks the file, print, exit and recognize commands for a run and shows the
        /// progress bar at 0. Passing true undoes that when the run completes and resets the
        /// progress bar.
        /// </summary>
        private void SetComponentStatus(bool status)
        {
            if (status)
            {
                openToolStripMenuItem.Enabled = true;
                scanToolStripMenuItem.Enabled = true;
                pageSetupToolStripMenuItem.Enabled = true;
                printToolStripMenuItem.Enabled = true;
                exitToolStripMenuItem.Enabled = true;
                toolStripButtonOpen.Enabled = true;
                toolStripButtonScan.Enabled = true;
                toolStripButtonPrint.Enabled = true;
                toolStripButtonExit.Enabled = true;
                // The caption must go back to "Recognize" because recognizeToolStripMenuItem_Click
                // reads it to decide between starting a run and stopping one.
                recognizeToolStripMenuItem.Text = "Recognize";
                toolStripButtonRecognize.Text = "Recognize";
                recognizeToolStripMenuItem.Enabled = true;
                toolStripButtonRecognize.Enabled = true;
                toolStripStatusLabel1.Text = "Finished";
                Cursor = Cursors.Default;
                toolStripProgressBar1.Value = 0;
                toolStripProgressBar1.Visible = false;
            }
            else
            {
                openToolStripMenuItem.Enabled = false;
                scanToolStripMenuItem.Enabled = false;
                pageSetupToolStripMenuItem.Enabled = false;
                printToolStripMenuItem.Enabled = false;
                exitToolStripMenuItem.Enabled = false;
                toolStripButtonOpen.Enabled = false;
                toolStripButtonScan.Enabled = false;
                toolStripButtonPrint.Enabled = false;
                toolStripButtonExit.Enabled = false;
                recognizeToolStripMenuItem.Enabled = false;
                toolStripButtonRecognize.Enabled = false;
                toolStripStatusLabel1.Text = "Processing...";
                toolStripProgressBar1.Visible = true;
                toolStripProgressBar1.Value = 0;
            }
        }

        /// <summary>
        /// Passing true disables every command that needs a preview image: zoom, fit, original size
        /// and recognize. clearPreviewToolStripMenuItem_Click passes true after it removes the
        /// image.
        /// </summary>
        private void SetStatusOnPreviewChanged(bool NoPreview)
        {
            if (NoPreview)
            {
                clearPreviewToolStripMenuItem.Enabled = false;
                viewOriginalSizeToolStripMenuItem.Enabled = false;
                fitToWindowToolStripMenuItem.Enabled = false;
                zoomInToolStripMenuItem.Enabled = false;
                zoomOutToolStripMenuItem.Enabled = false;
                recognizeToolStripMenuItem.Enabled = false;
                toolStripButtonRecognize.Enabled = false;
                toolStripButtonZoomIn.Enabled = false;
                toolStripButtonZoomOut.Enabled = false;
            }
            else
            {
                clearPreviewToolStripMenuItem.Enabled = true;
                viewOriginalSizeToolStripMenuItem.Enabled = true;
                fitToWindowToolStripMenuItem.Enabled = true;
                zoomInToolStripMenuItem.Enabled = true;
                zoomOutToolStripMenuItem.Enabled = true;
                recognizeToolStripMenuItem.Enabled = true;
                toolStripButtonRecognize.Enabled = true;
                toolStripButtonZoomIn.Enabled = true;
                toolStripButtonZoomOut.Enabled = true;
            }
        }

        /// <summary>
        /// Cut and Copy act only on a non-empty selection. After either one the three Paste
        /// controls are enabled, because frmMain_Load leaves them disabled until something has been
        /// put on the clipboard.
        /// </summary>
        private void Cut()
        {
            if (!string.IsNullOrEmpty(rtbOutput.SelectedText))
            {
                rtbOutput.Cut();
                pasteToolStripMenuItem.Enabled = true;
                toolStripButtonPaste.Enabled = true;
                toolStripMenuItemInCMSPaste.Enabled = true;
            }
        }

        private void Copy()
        {
            if (!string.IsNullOrEmpty(rtbOutput.SelectedText))
            {
                rtbOutput.Copy();
                pasteToolStripMenuItem.Enabled = true;
                toolStripButtonPaste.Enabled = true;
                toolStripMenuItemInCMSPaste.Enabled = true;
            }
        }

        private void Paste()
        {
            // Paste is limited to the plain Text clipboard format. Anything else on the clipboard,
            // such as an image, produces the error message instead of being inserted.
            DataFormats.Format format = DataFormats.GetFormat(DataFormats.Text);
            if (rtbOutput.CanPaste(format))
            {
                rtbOutput.Paste(format);
            }
            else
            {
                MessageBox.Show("Cannot paste object(s) into this TextBox!\nPlease, copy some texts and paste again.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        private void toolStripButtonExp2Word_Click(object sender, EventArgs e)
        {
            toMSWord2003docToolStripMenuItem_Click(sender, e);
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Deinitializing();
            Application.Exit();
        }

        private void clearToolStripMenuItem_Click(object sender, EventArgs e)
        {
            rtbOutput.Text = null;
        }

        private void toolStripButtonExp2Txt_Click(object sender, EventArgs e)
        {
            toTextDocumenttxtToolStripMenuItem_Click(sender, e);
        }

        private void toolStripButtonExit_Click(object sender, EventArgs e)
        {
            exitToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// The shared caption of the menu item and the toolbar button holds the run state.
        /// "Recognize" means idle, so a click starts the worker. Any other caption (DoWork sets
        /// "Stop") means a run is going, so a click asks the page to stop instead.
        /// </summary>
        private void recognizeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (File.Exists(fileName))
            {
                // The stop branch is taken only when both captions differ from "Recognize".
                // SetComponentStatus and DoWork always change the two captions together.
                if (!recognizeToolStripMenuItem.Text.Equals("Recognize") && !toolStripButtonRecognize.Text.Equals("Recognize"))
                {
                    toolStripStatusLabel1.Text = "Canceling...";
                    toolStripButtonRecognize.Text = "Stopping...";
                    recognizeToolStripMenuItem.Text = "Stopping...";
                    // Both controls stay disabled, and their caption stays "Stopping...", until
                    // RunWorkerCompleted calls SetComponentStatus(true). This prevents a second
                    // stop request or an early restart.
                    toolStripButtonRecognize.Enabled = false;
                    recognizeToolStripMenuItem.Enabled = false;
                    Cursor = Cursors.WaitCursor;
                    // The stop request goes to the page object rather than to the worker's
                    // CancelAsync, so the worker ends only when page.Recognize returns.
                    page.SendStopSignal();
                }
                else
                {
                    Cursor = Cursors.WaitCursor;
                    // The controls are disabled before RunWorkerAsync. That call throws
                    // InvalidOperationException if the worker is already busy, and the disabled
                    // controls keep a second click from reaching it.
                    SetComponentStatus(false);
                    backgroundWorker1.RunWorkerAsync();
                }
            }
        }

        /// <summary>
        /// Runs on the worker thread. The worker is handed to the page so that it can report
        /// progress, which arrives in backgroundWorker1_ProgressChanged. The preview, the captions
        /// and the cursor are changed through Invoke, on the window's own thread.
        /// </summary>
        private unsafe void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            page.SetProgressHandler(sender as System.ComponentModel.BackgroundWorker);
            // Cleaning is done only when the page reports noise. In that case the cleaned page is
            // saved as Clean.bmp and shown in the preview.
            if (page.ContainNoise())
            {
                page.Clean();
                string cleanFile = Application.StartupPath + @"\Recognizers\Clean.bmp";
                page.MakeFile(this.stringToChar(cleanFile), "BMP");
                // The bitmap is read into memory, and the Image is built from a MemoryStream
                // rather than from the file, so the file is not held locked. Deinitializing can
                // then delete Clean.bmp while the image is still shown.
                Invoke((MethodInvoker) delegate { ImagePreviewer.Image = Image.FromStream(new MemoryStream(File.ReadAllBytes(cleanFile))); });
            }
            // Segment returns the number of lines found. Each line is then segmented in turn, so
            // that all segmentation is finished before recognition begins.
            int lineCount = page.Segment();
            int[] lineSegments = new int[lineCount];
            for (int index = 0; index < lineCount; index++)
            {
                lineSegments[index] = page.getLineData(index).Segment();
            }
            // The Stop command is enabled only after segmentation. During the earlier steps both
            // controls stay disabled, so a stop request can reach the page only while Recognize
            // runs.
            Invoke((MethodInvoker) delegate
            {
                recognizeToolStripMenuItem.Text = "Stop";
                toolStripButtonRecognize.Text = "Stop";
                recognizeToolStripMenuItem.Enabled = true;
                toolStripButtonRecognize.Enabled = true;
                Cursor = Cursors.Default;
            });
            // Blocks the worker thread until recognition finishes or the page honours the stop
            // signal; DoWork then returns and RunWorkerCompleted runs on the window's thread.
            page.Recognize();
        }

        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A balloon tip appears only when the run was not reported as cancelled. An exception
            // thrown inside DoWork arrives here in e.Error and produces the warning balloon
            // instead of the success one.
            if (!e.Cancelled)
            {
                if (e.Error != null)
                {
                    notifyIcon1.Icon = SystemIcons.Warning;
                    notifyIcon1.BalloonTipTitle = "Khmer OCR";
                    notifyIcon1.BalloonTipText = "There was an error during the recognition.";
                    notifyIcon1.ShowBalloonTip(10);
                }
                else
                {
                    notifyIcon1.Icon = SystemIcons.Information;
                    notifyIcon1.BalloonTipTitle = "Khmer OCR";
                    notifyIcon1.BalloonTipText = "Recognition completed.\n\nClick here to see the result.";
                    notifyIcon1.ShowBalloonTip(10);
                }
            }
            // The output box is replaced with the page text in every case, including after an
            // error, and is then set back to the idle state by SetComponentStatus(true).
            if (rtbOutput.Text != "")
            {
                rtbOutput.Text = "";
            }
            rtbOutput.Text = page.GetFullText();
            SetComponentStatus(true);
        }

        private void backgroundWorker1_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // The bar keeps its default range of 0 to 100. A reported percentage outside that
            // range makes the Value setter throw ArgumentOutOfRangeException.
            toolStripProgressBar1.Value = e.ProgressPercentage;
        }

        private void toMSWord2003docToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The COM calls take their optional arguments by reference, so `missing` is set to
            // Missing.Value to let Word use its defaults for every argument not given.
            object missing = null;
            // FileName is cleared before the dialog opens, so a cancelled dialog leaves it empty
            // and the export is skipped. The result of ShowDialog itself is not checked.
            saveFileDialog1.FileName = "";
            saveFileDialog1.Filter = "Word Document (*.doc)|*.doc";
            saveFileDialog1.ShowDialog(this);
            if (!string.IsNullOrEmpty(saveFileDialog1.FileName))
            {
                missing = Missing.Value;
                Word.ApplicationClass word = new Word.ApplicationClass();
                Word.DocumentClass document = word.Documents.Add(ref missing, ref missing, ref missing, ref missing) as Word.DocumentClass;
                Word.Range range = document.Range(ref missing, ref missing);
                // The whole-document range takes the font name and size of the text box before the
                // text is typed. The saved .doc therefore uses the same font as the one shown on
                // screen.
                range.Font.Name = rtbOutput.Font.Name;
                range.Font.Size = rtbOutput.Font.Size;
                word.Selection.TypeText(rtbOutput.Text);
                object documentName = saveFileDialog1.FileName;
                document.SaveAs(ref documentName, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing);
                // Only the closing of Word is guarded. Because the success message sits in the
                // finally block, it appears even after the error message for a failed close.
                try
                {
                    document.Close(ref missing, ref missing, ref missing);
                    word.Quit(ref missing, ref missing, ref missing);
                }
                catch (Exception)
                {
                    MessageBox.Show("Error closing word application!");
                }
                finally
                {
                    MessageBox.Show("File has been successfully created.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
        }

        private void toTextDocumenttxtToolStripMenuItem_Click(object sender, EventArgs e)
        {
            saveFileDialog1.FileName = "";
            saveFileDialog1.Filter = "Text Document (*.txt)|*.txt";
            saveFileDialog1.ShowDialog(this);
            if (!string.IsNullOrEmpty(saveFileDialog1.FileName))
            {
                try
                {
                    int index = 0;
                    FileStream stream = new FileStream(saveFileDialog1.FileName, FileMode.Create);
                    StreamWriter writer = new StreamWriter(stream);
                    string text = rtbOutput.Text;
                    // The text is written one character at a time. Each "\n" becomes the writer's
                    // NewLine (Environment.NewLine, "\r\n" on Windows). For example, "ab\ncd" is
                    // written as "ab\r\ncd".
                    while (index < text.Length)
                    {
                        if (text[index].ToString().Equals("\n"))
                        {
                            writer.Write(writer.NewLine);
                        }
                        else
                        {
                            writer.Write(text[index].ToString());
                        }
                        index++;
                    }
                    writer.Close();
                    stream.Close();
                    MessageBox.Show("File has been successfully created.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                catch (Exception)
                {
                    MessageBox.Show("Cannot create file", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            new frmAbout().ShowDialog(this);
        }

        /// <summary>
        /// Also runs when the Clear command sets Text to null. That leaves the box empty, so the
        /// export, Clear and Select All controls are disabled again.
        /// </summary>
        private void rtbOutput_TextChanged(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(rtbOutput.Text))
            {
                disableComponents();
            }
            else
            {
                enableComponents();
            }
        }

        private void frmMain_Load(object sender, EventArgs e)
        {
            // Focusing the box and then calling the SelectionChanged handler directly sets Cut,
            // Copy and Delete from the real selection, which is empty at start, so they begin
            // disabled.
            if (rtbOutput.CanSelect)
            {
                rtbOutput.Select();
            }
            rtbOutput_SelectionChanged(sender, e);
            pasteToolStripMenuItem.Enabled = false;
            toolStripButtonPaste.Enabled = false;
            toolStripMenuItemInCMSPaste.Enabled = false;
            // The preview starts at original size. Its initial image is the one loaded from
            // resources in InitializeComponent.
            ImagePreviewer.ViewOriginalSize();
            toolStripStatusLabel1.Text = "Ready";
            // Centers the previewer toolbar in its panel. For example, a panel 302 wide and a
            // toolbar 181 wide give x = (302 − 181) / 2 = 60; panel1_SizeChanged repeats this
            // whenever the panel is resized.
            toolStripImagePreviewer.Location = new Point((panel1.Width - toolStripImagePreviewer.Width) / 2, 0);
        }

        private void ImagePreviewer_Click(object sender, EventArgs e)
        {
        }

        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Copy();
        }

        private void selectAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(rtbOutput.Text))
            {
                rtbOutput.SelectAll();
            }
        }

        /// <summary>
        /// All eight cut, copy and delete controls, across the menu, the toolbar and the context
        /// menu, follow one flag: whether any text is selected.
        /// </summary>
        private void rtbOutput_SelectionChanged(object sender, EventArgs e)
        {
            bool textSelected = false;
            if (!string.IsNullOrEmpty(rtbOutput.SelectedText))
            {
                textSelected = true;
            }
            cutToolStripMenuItem.Enabled = textSelected;
            copyToolStripMenuItem.Enabled = textSelected;
            deleteToolStripMenuItem.Enabled = textSelected;
            toolStripButtonCut.Enabled = textSelected;
            toolStripButtonCopy.Enabled = textSelected;
            toolStripMenuItemInCMSCut.Enabled = textSelected;
            toolStripMenuItemInCMSCopy.Enabled = textSelected;
            toolStripMenuItemInCMSDelete.Enabled = textSelected;
        }

        private void cutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Cut();
        }

        private void pasteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Paste();
        }

        /// <summary>
        /// The menu commands check for an image and explain when there is none. The toolbar zoom
        /// buttons call the previewer directly and rely on SetStatusOnPreviewChanged(true) to
        /// disable them once the preview is cleared.
        /// </summary>
        private void zoomInToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ImagePreviewer.Image != null)
            {
                ImagePreviewer.ZoomIn();
            }
            else
            {
                MessageBox.Show("Cannot use this tool!\nMake sure you open your picture first.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        private void zoomOutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ImagePreviewer.Image != null)
            {
                ImagePreviewer.ZoomOut();
            }
            else
            {
                MessageBox.Show("Cannot use this tool!\nMake sure you open your picture first.", "Khmer OCR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        private void toolStripButtonZoomIn_Click(object sender, EventArgs e)
        {
            ImagePreviewer.ZoomIn();
        }

        private void toolStripButtonZoomOut_Click(object sender, EventArgs e)
        {
            ImagePreviewer.ZoomOut();
        }

        private void clearPreviewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ImagePreviewer.Image != null)
            {
                ImagePreviewer.Image = null;
                this.SetStatusOnPreviewChanged(true);
            }
        }

        /// <summary>
        /// After Page Setup has assigned a document, pageSetupDialog1.Document is no longer null.
        /// Print then reuses that printDoc, with the text and font captured when Page Setup was
        /// opened, instead of building a new one.
        /// </summary>
        private void printToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (pageSetupDialog1.Document == null)
            {
                printDoc = new TextPrintDocument(rtbOutput.Text, rtbOutput.Font);
            }
            printDialog1.Document = printDoc;
            if (printDialog1.ShowDialog(this) == DialogResult.OK)
            {
                printDoc.Print();
            }
        }

        private void pageSetupToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Each visit to Page Setup builds a fresh TextPrintDocument from the current text and
            // font. The margins and paper chosen in the dialog are applied to that document, which
            // Print uses from then on.
            printDoc = new TextPrintDocument(rtbOutput.Text, rtbOutput.Font);
            pageSetupDialog1.Document = printDoc;
            pageSetupDialog1.ShowDialog(this);
        }

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            ImagePreviewer.FitToWindow();
        }

        private void btnFitToWindow_Click(object sender, EventArgs e)
        {
            ImagePreviewer.FitToWindow();
        }

        private void btnOriginalSize_Click(object sender, EventArgs e)
        {
            ImagePreviewer.ViewOriginalSize();
        }

        /// <summary>
        /// Flipping Checked raises CheckedChanged, which collapses or restores the text pane. The
        /// context menu's "Hide this TextBox" item also comes here, so it toggles the pane the same
        /// way.
        /// </summary>
        private void TextBoxToolStripMenuItem_Click(object sender, EventArgs e)
        {
            TextBoxToolStripMenuItem.Checked = !TextBoxToolStripMenuItem.Checked;
            ImagePreviewer.Refresh();
        }

        private void TextBoxToolStripMenuItem_CheckedChanged(object sender, EventArgs e)
        {
            // Collapsing Panel2 gives the image preview the whole width of the split container.
            splitContainer1.Panel2Collapsed = !TextBoxToolStripMenuItem.Checked;
        }

        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Replacing the selection with an empty string removes it.
            if (rtbOutput.SelectedText != "")
            {
                rtbOutput.SelectedText = "";
            }
        }

        private void panel1_SizeChanged(object sender, EventArgs e)
        {
            toolStripImagePreviewer.Location = new Point((panel1.Width - toolStripImagePreviewer.Width) / 2, 0);
        }

        private void tsbViewOriginalSize_Click(object sender, EventArgs e)
        {
            ImagePreviewer.ViewOriginalSize();
        }

        private void tsbFitToWindow_Click(object sender, EventArgs e)
        {
            ImagePreviewer.FitToWindow();
        }

        private void StatusBarToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Flipping Checked raises CheckedChanged, which shows or hides the status strip to
            // match.
            StatusBarToolStripMenuItem.Checked = !StatusBarToolStripMenuItem.Checked;
        }

        private void StatusBarToolStripMenuItem_CheckedChanged(object sender, EventArgs e)
        {
            statusStrip1.Visible = StatusBarToolStripMenuItem.Checked;
        }

        private void notifyIcon1_BalloonTipClicked(object sender, EventArgs e)
        {
            // Brings the window to the front when the user clicks the recognition balloon.
            Activate();
        }

        /// <summary>
        /// The dialog starts from the box's current font. If the user cancels, fontDialog1.Font
        /// still holds that same font, so assigning it back leaves the text unchanged.
        /// </summary>
        private void fontToolStripMenuItem_Click(object sender, EventArgs e)
        {
            fontDialog1.Font = rtbOutput.Font;
            fontDialog1.ShowDialog(this);
            rtbOutput.Font = fontDialog1.Font;
        }

        private void toolStripButtonFont_Click(object sender, EventArgs e)
        {
            this.fontToolStripMenuItem_Click(sender, e);
        }

        /// <summary>
        /// Only a disposing call releases the components container, which holds the context menu
        /// and the tray icon. The finally block ensures the base form is disposed even if releasing
        /// the container throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    this.DisposeComponents();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
    }
}
