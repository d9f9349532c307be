using System;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>
/// Holds a bit image as Height row pointers of Width cells each. The orig fields keep the box's
/// place in the source image; X1..Y2 are its current bounds.
/// </summary>
public class Box : IDisposable
{
    private int Height;
    private int Width;
    private int origX1;
    private int origY1;
    private int origX2;
    private int origY2;
    private int X1;
    private int Y1;
    private int X2;
    private int Y2;
    private unsafe bool** Data;
    private bool filled;
    public unsafe Box()
    {
        this.Data = null;
        this.Height = 0;
        this.Width = 0;
        this.origX1 = 0;
        this.origX2 = 0;
        this.origY1 = 0;
        this.origY2 = 0;
        this.X1 = 0;
        this.X2 = 0;
        this.Y1 = 0;
        this.Y2 = 0;
        this.filled = false;
    }

    /// <summary>
    /// Deep copy: the rows are allocated anew, so disposing either box leaves the other intact.
    /// </summary>
    public unsafe Box(Box source)
    {
        this.Height = source.Height;
        this.Width = source.Width;
        this.origX1 = source.origX1;
        this.origX2 = source.origX2;
        this.origY1 = source.origY1;
        this.origY2 = source.origY2;
        this.X1 = source.X1;
        this.X2 = source.X2;
        this.Y1 = source.Y1;
        this.Y2 = source.Y2;
        this.filled = source.filled;
        this.Allocate();
        for (int row = 0; row < this.Height; row++)
        {
            for (int col = 0; col < this.Width; col++)
            {
                this.Data[row][col] = source.Data[row][col];
            }
        }
    }

    /// <summary>
    /// Allocates Height rows of Width cells, all false, the way FreeData releases them.
    /// </summary>
    private unsafe void Allocate()
    {
        this.Data = (bool**)Marshal.AllocHGlobal(Math.Max(this.Height, 1) * sizeof(bool*)).ToPointer();
        for (int row = 0; row < this.Height; row++)
        {
            this.Data[row] = (bool*)Marshal.AllocHGlobal(Math.Max(this.Width, 1)).ToPointer();
            for (int col = 0; col < this.Width; col++)
            {
                this.Data[row][col] = false;
            }
        }
    }

    /// <summary>
    /// Drops the old rows and takes the bounds x1 &lt;= row &lt; x2, y1 &lt;= col &lt; y2 as both
    /// the current and the original place.
    /// </summary>
    private unsafe void Resize(int x1, int x2, int y1, int y2)
    {
        if (this.Data != null)
        {
            this.FreeData();
        }
        this.Height = x2 - x1;
        this.Width = y2 - y1;
        this.X1 = x1;
        this.X2 = x2;
        this.Y1 = y1;
        this.Y2 = y2;
        this.SetOrigLocation(x1, x2, y1, y2);
        this.Allocate();
        this.filled = true;
    }

    /// <summary>
    /// Copies rows x1 to x2 - 1 and columns y1 to y2 - 1 of a larger image. Rows above the image
    /// (x1 = -1 when ink starts on its first row) stay blank.
    /// </summary>
    public unsafe void SetData(bool** source, int x1, int x2, int y1, int y2)
    {
        this.Resize(x1, x2, y1, y2);
        for (int row = Math.Max(0, -x1); row < this.Height; row++)
        {
            for (int col = 0; col < this.Width; col++)
            {
                this.Data[row][col] = source[x1 + row][y1 + col];
            }
        }
    }

    /// <summary>
    /// Sets the cells of rows top to bottom - 1 and columns left to right - 1 whose label is
    /// region; every other cell stays blank.
    /// </summary>
    public unsafe void SetData(int[,] labels, int region, int top, int bottom, int left, int right)
    {
        this.Resize(top, bottom, left, right);
        for (int row = 0; row < this.Height; row++)
        {
            for (int col = 0; col < this.Width; col++)
            {
                this.Data[row][col] = labels[top + row, left + col] == region;
            }
        }
    }

    /// <summary>
    /// False outside the box, so neighbours of an edge pixel read as blank.
    /// </summary>
    public unsafe bool GetPixel(int row, int col)
    {
        if (row < 0 || col < 0 || row >= this.Height || col >= this.Width)
        {
            return false;
        }
        return this.Data[row][col];
    }

    /// <summary>
    /// Writes the box as a 1-bit Windows bitmap when FileType is "BMP"; any other type writes
    /// nothing. Rows are packed as Page.ToBYTEArray packs them: bottom-up, a 1 bit for each cell
    /// that is not set.
    /// </summary>
    public unsafe void MakeFile(string FileName, string FileType)
    {
        if (string.Compare(FileType, "BMP", true) != 0)
        {
            return;
        }
        int stride = Box.RowBytes(this.Width);
        byte[] rows = new byte[stride * this.Height];
        for (int row = 0; row < this.Height; row++)
        {
            int offset = (this.Height - 1 - row) * stride;
            for (int col = 0; col < stride * 8; col++)
            {
                if (!this.GetPixel(row, col))
                {
                    rows[offset + col / 8] |= (byte)(0x80 >> (col % 8));
                }
            }
        }
        fixed (byte* packed = rows)
        {
            Box.WriteMonochromeBMP(FileName, this.Width, this.Height, packed);
        }
    }

    /// <summary>
    /// Bytes in one row of a 1-bit bitmap: one bit per pixel, padded to a multiple of 4 bytes.
    /// </summary>
    internal static int RowBytes(int width)
    {
        return ((width + 31) / 32) * 4;
    }

    /// <summary>
    /// Writes a 1-bit Windows bitmap (Box.MakeFile, Page.MakeFile). rows holds height rows of
    /// RowBytes(width) bytes, bottom-up; palette index 0 is black (ink), index 1 white.
    /// </summary>
    internal static unsafe void WriteMonochromeBMP(string fileName, int width, int height, byte* rows)
    {
        int imageSize = Box.RowBytes(width) * height;
        int offset = 14 + 40 + 8;
        using (BinaryWriter writer = new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.Write)))
        {
            // BITMAPFILEHEADER
            writer.Write((byte)'B');
            writer.Write((byte)'M');
            writer.Write(offset + imageSize);
            writer.Write(0);
            writer.Write(offset);
            // BITMAPINFOHEADER: positive height, so the rows are stored bottom-up
            writer.Write(40);
            writer.Write(width);
            writer.Write(height);
            writer.Write((short)1);
            writer.Write((short)1);
            writer.Write(0);
            writer.Write(imageSize);
            writer.Write(2835);
            writer.Write(2835);
            writer.Write(2);
            writer.Write(2);
            // Palette: black, then white (blue, green, red, reserved)
            writer.Write(0x00000000);
            writer.Write(0x00FFFFFF);
            for (int i = 0; i < imageSize; i++)
            {
                writer.Write(rows[i]);
            }
        }
    }

    public unsafe void Reset(int row, int col)
    {
        this.Data[row][col] = false;
    }

    /// <summary>
    /// Frees every row before the row array. Height must still equal the number of rows allocated.
    /// </summary>
    private unsafe void FreeData()
    {
        for (int row = 0; row < this.Height; row++)
        {
            Marshal.FreeHGlobal((IntPtr) this.Data[row]);
        }
        Marshal.FreeHGlobal((IntPtr) this.Data);
        this.Data = null;
    }

    public bool IsFilled()
    {
        return this.filled;
    }

    public int GetOrigX1()
    {
        return this.origX1;
    }

    public int GetOrigX2()
    {
        return this.origX2;
    }

    public int GetOrigY1()
    {
        return this.origY1;
    }

    public int GetOrigY2()
    {
        return this.origY2;
    }

    public int GetHeight()
    {
        return this.Height;
    }

    public int GetX1()
    {
        return this.X1;
    }

    public int GetX2()
    {
        return this.X2;
    }

    public int GetY1()
    {
        return this.Y1;
    }

    public int GetY2()
    {
        return this.Y2;
    }

    public int GetWidth()
    {
        return this.Width;
    }

    /// <summary>
    /// The argument order is x1, x2, y1, y2, not the order in which the fields are declared.
    /// </summary>
    public void SetOrigLocation(int x1, int x2, int y1, int y2)
    {
        this.origX1 = x1;
        this.origX2 = x2;
        this.origY1 = y1;
        this.origY2 = y2;
    }

    public void SetFill(bool filled)
    {
        this.filled = filled;
    }

    public unsafe bool** GetData()
    {
        return this.Data;
    }

    /// <summary>
    /// Data is freed only on the disposing path, when disposing is true.
    /// </summary>
    protected virtual unsafe void Dispose(bool disposing)
    {
        if (disposing && this.Data != null)
        {
            this.FreeData();
        }
    }

    public void Dispose()
    {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }
}
