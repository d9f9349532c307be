using System;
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
    /// Frees every row before the row array. Height must still equal the number of rows allocated.
    /// </summary>
    private unsafe void FreeData()
    {
        for (int row = 0; row < this.Height; row++)
        {
            Module1.delete(this.Data[row]);
        }
        Module1.delete(this.Data);
    }

    [return: MarshalAs(UnmanagedType.U1)]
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

    public void SetFill([MarshalAs(UnmanagedType.U1)] bool b)
    {
        this.filled = b;
    }

    public unsafe bool** GetData()
    {
        return this.Data;
    }

    /// <summary>
    /// Data is freed only on the disposing path, when b is true.
    /// </summary>
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
    {
        if (b)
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
