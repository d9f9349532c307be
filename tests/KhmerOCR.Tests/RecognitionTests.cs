using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using KhmerOCR.Tests;
using Xunit;

[CollectionDefinition("Recognition", DisableParallelization = true)]
public class RecognitionCollection
{
}

/// <summary>
/// Recognition as frmMain joins it: the tables and frame sizes from frmMain.Initialize (shipped
/// under the test folder's Recognizers), a Page opened, cleaned and segmented, then Recognize with
/// the HVite stand-in. RecognitionPage.bmp is made of the glyph samples the model was made from:
/// ខ្មែរ ក្រុម ស្តុក ប្រេង / ទះ ញញឹម ឡាន. Under dotnet test Application.StartupPath names the SDK's
/// test host, so each test runs with the command line moved to the test folder, alone.
/// </summary>
[Collection("Recognition")]
public class RecognitionTests : TempFolderTests
{
    private const string PageText = "Ex\u00B8rkRums\u00AF\u00FAkebRg\nT:JJwmLan";

    private readonly IDisposable fromTestFolder = FormsTestThread.FromTestFolder();

    public override void Dispose()
    {
        this.fromTestFolder.Dispose();
        base.Dispose();
    }

    /// <summary>
    /// Runs frmMain.Initialize on a form whose constructor never ran, opens the page and segments
    /// it as frmMain's DoWork does.
    /// </summary>
    private static Page Open(string file, BackgroundWorker worker)
    {
        Type type = typeof(Page).Assembly.GetType("KhmerOCR.frmMain");
        object form = FormatterServices.GetUninitializedObject(type);
        BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
        type.GetMethod("Initialize", flags).Invoke(form, null);
        int status;
        Page page = PageFiles.Open(file, (int)type.GetField("FrameSizeX", flags).GetValue(form),
            (int)type.GetField("FrameSizeY", flags).GetValue(form), (Prerequisite)type.GetField("prerequisite", flags).GetValue(form), out status);
        Assert.Equal(1, status);
        page.Clean();
        Segment(page);
        page.SetProgressHandler(worker);
        return page;
    }

    // The page's lines, then each line's characters, as DoWork cuts them before each run.
    private static void Segment(Page page)
    {
        int lines = page.Segment();
        for (int i = 0; i < lines; i++)
        {
            page.getLineData(i).Segment();
        }
    }

    private static BackgroundWorker Worker()
    {
        BackgroundWorker worker = new BackgroundWorker();
        worker.WorkerReportsProgress = true;
        return worker;
    }

    [Fact]
    public void RecognizesThePageIntoLimonText()
    {
        Assert.Equal(FormsTestThread.Folder, Application.StartupPath);
        using (Page page = Open(Path.Combine(FormsTestThread.Folder, "RecognitionPage.bmp"), Worker()))
        {
            page.Recognize();
            Assert.Equal(PageText, page.GetFullText());
        }
        string[] list = File.ReadAllLines(Path.Combine(FormsTestThread.Folder, "Recognizers", "Data", "List.scp"));
        Assert.Equal(29, list.Length);
        byte[] file = File.ReadAllBytes(Path.Combine(FormsTestThread.Folder, "Recognizers", "Data", "00000.fea"));
        // One 18-value frame: nSamples 1, sampPeriod 100000, sampSize 72, parmKind USER.
        Assert.Equal(new byte[] { 0, 0, 0, 1, 0, 1, 0x86, 0xA0, 0, 72, 0, 9 }, SubArray(file, 0, 12));
        Assert.Equal(12 + 72, file.Length);
    }

    // A second Recognize click on the same page cuts it afresh and gives the same text.
    [Fact]
    public void SecondRunOnTheSamePageGivesTheSameText()
    {
        using (Page page = Open(Path.Combine(FormsTestThread.Folder, "RecognitionPage.bmp"), Worker()))
        {
            page.Recognize();
            Segment(page);
            page.Recognize();
            Assert.Equal(PageText, page.GetFullText());
        }
    }

    [Fact]
    public void StopSignalEndsTheRunWithTheTextMappedSoFar()
    {
        BackgroundWorker worker = Worker();
        using (Page page = Open(Path.Combine(FormsTestThread.Folder, "RecognitionPage.bmp"), worker))
        {
            // 8 of the 29 characters give 27 %: the stop comes after the CRO of ក្រុម and its ុ.
            worker.ProgressChanged += (sender, e) =>
            {
                if (e.ProgressPercentage >= 25)
                {
                    page.SendStopSignal();
                }
            };
            page.Recognize();
            Assert.Equal("Ex\u00B8rkRu", page.GetFullText());
        }
        Assert.Equal(8, File.ReadAllLines(Path.Combine(FormsTestThread.Folder, "Recognizers", "Data", "List.scp")).Length);
    }

    /// <summary>
    /// One line of blocks of the given widths, far enough apart that SortByLimonOrder keeps their
    /// order, mapped from a Result.mlf holding ids (label lines with and without times).
    /// </summary>
    [Theory]
    [InlineData("h002 h001 c001", "8 8 8", "Ek")]                 // Elim: ែ hook + េ give one code
    [InlineData("c001 v006", "8 2", "k'")]                         // Verif R: ុ too narrow is ់
    [InlineData("c001 h005", "8 3", "ku")]                         // Verif O: ់ too wide is ុ
    [InlineData("c001 s015", "8 12", "k\u00A1")]                   // Verif *: ្ល -> ្ន -> ្ក
    [InlineData("c001 s015", "8 16", "k\u00BB")]                   // Verif *: ្ល wide enough stays
    [InlineData("c034 v002", "8 8", "Di\u00AD")]                   // ិ before the last code of ឌ្ឍ
    [InlineData("c034 h004", "8 8", "D:\u00AD")]                   // ះ likewise
    [InlineData("c001 v002", "8 8", "ki")]                         // after a one-code consonant
    [InlineData("h020 c021 c005", "8 8 8", "ebRg")]                // ParentSupport: េ្រ around ប
    [InlineData("h019 c001", "8 8", "(k")]                         // a free-standing ( opens a line
    public void MappingRulesCorrectTheRecognisedIds(string ids, string widths, string expected)
    {
        string[] id = ids.Split(' ');
        string[] width = widths.Split(' ');
        int[,] grid = new int[40, 20 + (id.Length * 30)];
        int left = 10;
        for (int k = 0; k < id.Length; k++)
        {
            PageFiles.Fill(grid, 10, left, 20, int.Parse(width[k]));
            left += 30;
        }
        string file = PageFiles.Write(grid, this.dir);
        string lab = Path.Combine(FormsTestThread.Folder, "Recognizers", "HTK", "Lab");
        Directory.CreateDirectory(lab);
        string mlf = "#!MLF!#\n";
        for (int k = 0; k < id.Length; k++)
        {
            mlf += "\"*/" + k + ".rec\"\n" + (k % 2 == 0 ? "0 200000 " + id[k] + " -12.5" : id[k]) + "\n.\n";
        }
        File.WriteAllText(Path.Combine(lab, "Result.mlf"), mlf);
        using (Page page = Open(file, Worker()))
        {
            Assert.Equal(id.Length, page.getLineData(0).GetNumberOfCharacter());
            typeof(Page).GetMethod("Mapping", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(page, null);
            Assert.Equal(expected, page.GetFullText());
        }
    }

    // An unstarred Verif entry ends the search, though a starred entry came before it.
    [Fact]
    public void VerifEndsAtAnUnstarredReplacement()
    {
        int[,] grid = new int[40, 40];
        PageFiles.Fill(grid, 10, 10, 20, 8);
        Prerequisite pre = new Prerequisite();
        pre.Verif = new System.Collections.Hashtable();
        pre.Verif.Add("*s015", "15|s010|R");
        pre.Verif.Add("c001", "99|c002|R");
        pre.Verif.Add("c002", "99|c003|R");
        int status;
        using (Page page = PageFiles.Open(PageFiles.Write(grid, this.dir), 36, 8, pre, out status))
        {
            object[] args = { "c001", 8 };
            typeof(Page).GetMethod("Validate", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(page, args);
            Assert.Equal("c002", args[0]);
        }
    }

    private static byte[] SubArray(byte[] data, int start, int length)
    {
        byte[] part = new byte[length];
        Array.Copy(data, start, part, 0, length);
        return part;
    }
}
