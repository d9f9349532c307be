namespace KhmerOCR.Tests
{
    using System;
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// Test pages drawn in an int grid (1 = ink), written with Box.MakeFile and opened as a Page.
    /// </summary>
    internal static class PageFiles
    {
        public static void Fill(int[,] grid, int top, int left, int height, int width)
        {
            for (int row = top; row < top + height; row++)
            {
                for (int col = left; col < left + width; col++)
                {
                    grid[row, col] = 1;
                }
            }
        }

        // Writes the grid as a monochrome bitmap of a new name in the folder.
        public static string Write(int[,] grid, string folder)
        {
            string path = Path.Combine(folder, Guid.NewGuid().ToString("N") + ".bmp");
            Box box = new Box();
            box.SetData(grid, 1, 0, grid.GetLength(0), 0, grid.GetLength(1));
            box.MakeFile(path, "BMP");
            return path;
        }

        // Opens the file as frmMain.OpenPage does; status 1 means it was read as a monochrome
        // bitmap.
        public static unsafe Page Open(string path, int frameSizeX, int frameSizeY, Prerequisite pre, out int status)
        {
            int read;
            Page page = new Page(path, frameSizeX, frameSizeY, pre, new ToolStripStatusLabel(), &read);
            status = read;
            return page;
        }
    }
}
