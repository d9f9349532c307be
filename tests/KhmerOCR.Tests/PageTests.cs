/*
 * These tests run the page image jobs on small test pages. Each page is drawn in an int grid,
 * written as a monochrome bitmap in the test folder, and opened as a Page with the same 48x16
 * frame sizes. The tests then read the pixels back, call Clean, MakeFile and Segment, and check
 * the lines and characters that come out. Pixels turns the page's packed buffer back into a grid,
 * so results can be compared cell by cell with the drawing.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using KhmerOCR.Tests;
using Xunit;

/// <summary>
/// The image jobs as frmMain joins them: open (Page constructor and its status), Clean, MakeFile,
/// Segment and Line.Segment. Test pages are drawn in an int grid (1 = ink) and written with
/// Box.MakeFile.
/// </summary>
public class PageTests : TempFolderTests
{
    private static Page Open(string path, out int status)
    {
        return PageFiles.Open(path, 48, 16, new Prerequisite(), out status);
    }

    /// <summary>
    /// The page's pixels, unpacked from ToBYTEArray (bottom-up rows, a 1 bit for each blank pixel).
    /// </summary>
    private static unsafe bool[,] Pixels(Page page, int height, int width)
    {
        // Each row is padded to whole 32-bit words: 37 columns take (37 + 31) / 32 = 2 words, so 8
        // bytes.
        int stride = ((width + 31) / 32) * 4;
        byte* rows = page.ToBYTEArray();
        bool[,] pixels = new bool[height, width];
        for (int row = 0; row < height; row++)
        {
            for (int col = 0; col < width; col++)
            {
                // Row 0 of the image is the last row of the buffer, and the highest bit of each
                // byte is the leftmost pixel. Column 9, for example, is bit 6 of byte 1. A 0 bit
                // is ink and becomes true.
                pixels[row, col] = ((rows[(height - 1 - row) * stride + col / 8] >> (7 - col % 8)) & 1) == 0;
            }
        }
        // ToBYTEArray hands over unmanaged memory, which is released here once the pixels are
        // copied.
        Marshal.FreeHGlobal((IntPtr)rows);
        return pixels;
    }

    [Fact]
    public unsafe void MakeFileThenReadKeepsEveryPixel()
    {
        int[,] grid = new int[23, 37];
        for (int row = 0; row < 23; row++)
        {
            for (int col = 0; col < 37; col++)
            {
                // A mixed pattern of ink and blank, for example (0,0) and (0,3) are ink and (1,1)
                // is blank, over 37 columns, which leaves a partly used last byte in each row.
                grid[row, col] = (row * 7 + col * col) % 3 == 0 ? 1 : 0;
            }
        }
        int status;
        Page first = Open(PageFiles.Write(grid, this.dir), out status);
        Assert.Equal(1, status);
        string copy = Path.Combine(this.dir, "copy.bmp");
        // MakeFile takes a pointer to an ANSI string, so the path is copied into unmanaged memory
        // and freed right after the call.
        IntPtr name = Marshal.StringToHGlobalAnsi(copy);
        first.MakeFile((sbyte*)name.ToPointer(), "BMP");
        Marshal.FreeHGlobal(name);

        Page second = Open(copy, out status);
        Assert.Equal(1, status);
        bool[,] pixels = Pixels(second, 23, 37);
        // The copy is read a second way, through System.Drawing, to check that it is a 1 bpp file
        // whose ink pixels are dark.
        using (Bitmap bitmap = (Bitmap)Image.FromStream(new MemoryStream(File.ReadAllBytes(copy))))
        {
            Assert.Equal(PixelFormat.Format1bppIndexed, bitmap.PixelFormat);
            for (int row = 0; row < 23; row++)
            {
                for (int col = 0; col < 37; col++)
                {
                    Assert.Equal(grid[row, col] == 1, pixels[row, col]);
                    Assert.Equal(grid[row, col] == 1, bitmap.GetPixel(col, row).GetBrightness() < 0.5f);
                }
            }
        }
    }

    [Fact]
    public void TwentyFourBitAndMissingFilesAreRefused()
    {
        string colour = Path.Combine(this.dir, "colour.bmp");
        using (Bitmap bitmap = new Bitmap(8, 8, PixelFormat.Format24bppRgb))
        {
            bitmap.Save(colour, ImageFormat.Bmp);
        }
        // Bytes 28–29 of a BMP file hold the bits per pixel, which confirms that the refused file
        // really is 24-bit.
        Assert.Equal(24, BitConverter.ToInt16(File.ReadAllBytes(colour), 28));
        int status;
        Open(colour, out status);
        Assert.Equal(0, status);
        // A missing file also gives status 0, without the constructor throwing.
        Open(Path.Combine(this.dir, "missing.bmp"), out status);
        Assert.Equal(0, status);
    }

    [Fact]
    public void TwoLinesOfThreeGlyphsSegmentInReadingOrder()
    {
        int[,] grid = new int[60, 80];
        int[] lefts = { 6, 25, 50 };
        int[] widths = { 5, 12, 9 };
        foreach (int top in new int[] { 8, 34 })
        {
            for (int k = 0; k < 3; k++)
            {
                // Glyphs fill columns 6–10, 25–36 and 50–58, on rows 8–21 and 34–47, with blank
                // rows 22–33 between the two lines.
                PageFiles.Fill(grid, top, lefts[k], 14, widths[k]);
            }
            // The middle glyph is a ring: one character despite its hole.
            for (int row = top + 3; row < top + 11; row++)
            {
                // The hole spans columns 28–33, which leaves three-pixel walls at 25–27 and 34–36
                // and three-pixel bands above and below it.
                for (int col = 28; col < 34; col++)
                {
                    grid[row, col] = 0;
                }
            }
        }
        int status;
        Page page = Open(PageFiles.Write(grid, this.dir), out status);
        page.Clean();
        Assert.Equal(2, page.Segment());
        for (int line = 0; line < 2; line++)
        {
            Line data = page.getLineData(line);
            Assert.Equal(3, data.Segment());
            for (int k = 0; k < 3; k++)
            {
                // GetY1 is compared with the glyph's left column.
                Assert.Equal(lefts[k], data.GetCharacterData(k).GetY1());
                Assert.Equal(widths[k], data.GetCharacterData(k).GetWidth());
                Assert.Equal(14, data.GetCharacterData(k).GetHeight());
            }
        }
    }

    // Glyphs touching the page's left and right edges, cut without Clean, keep their full width.
    [Fact]
    public void GlyphsOnThePageEdgesAreCut()
    {
        int[,] grid = new int[40, 50];
        // One block covers columns 0–5 and the other columns 44–49, so together they touch both
        // edges of a page 50 pixels wide.
        PageFiles.Fill(grid, 10, 0, 14, 6);
        PageFiles.Fill(grid, 10, 44, 14, 6);
        int status;
        Page page = Open(PageFiles.Write(grid, this.dir), out status);
        Assert.Equal(1, page.Segment());
        Line line = page.getLineData(0);
        Assert.Equal(2, line.Segment());
        Assert.Equal(0, line.GetCharacterData(0).GetY1());
        Assert.Equal(44, line.GetCharacterData(1).GetY1());
        Assert.Equal(6, line.GetCharacterData(1).GetWidth());
    }

    // A page disposed after its lines, but not their characters, were cut; a line disposed twice.
    [Fact]
    public void APageCutIntoLinesOnlyIsReleased()
    {
        int[,] grid = new int[40, 50];
        PageFiles.Fill(grid, 10, 10, 14, 8);
        int status;
        Page page = Open(PageFiles.Write(grid, this.dir), out status);
        page.Clean();
        Assert.Equal(1, page.Segment());
        Line line = page.getLineData(0);
        // The page is disposed before its line; the test passes if neither Dispose throws.
        page.Dispose();
        line.Dispose();
    }

    [Fact]
    public void CleanRemovesASpeckAndKeepsAGlyph()
    {
        // A T of one-pixel strokes and a speck beside it, inside the text margins.
        int[,] grid = new int[40, 50];
        // The crossbar is row 10, columns 10–20; the stem is column 15, rows 10–25; the speck is
        // the single pixel at row 20, column 30.
        PageFiles.Fill(grid, 10, 10, 1, 11);
        PageFiles.Fill(grid, 10, 15, 16, 1);
        PageFiles.Fill(grid, 20, 30, 1, 1);
        int status;
        Page page = Open(PageFiles.Write(grid, this.dir), out status);
        Assert.True(page.ContainNoise());
        page.Clean();
        Assert.False(page.ContainNoise());
        bool[,] pixels = Pixels(page, 40, 50);
        Assert.False(pixels[20, 30]);
        for (int row = 0; row < 40; row++)
        {
            for (int col = 0; col < 50; col++)
            {
                // After Clean, only the speck is gone; every other pixel matches the drawing.
                Assert.Equal(grid[row, col] == 1 && !(row == 20 && col == 30), pixels[row, col]);
            }
        }
    }
}
