using System;
using System.IO;
using System.Runtime.InteropServices;

public partial class Page
{
	/// <summary>
	/// Reads the 1-bit Windows bitmap named by FileName into Data, Width and Height. Returns 1 when
	/// the page is read and 0 when the file is missing, unreadable or not an uncompressed 1-bit
	/// bitmap. Rows are stored bottom-up (top-down for a negative height), padded to 4 bytes; the
	/// darker palette entry is ink.
	/// </summary>
	protected unsafe int ReadMonochromeBMP() {

		byte[] file;
		try {
			file = File.ReadAllBytes(Marshal.PtrToStringAnsi((IntPtr) this.FileName));
		}
		catch (IOException) {
			return 0;
		}
		catch (UnauthorizedAccessException) {
			return 0;
		}

		if (file.Length < 54 || file[0] != 'B' || file[1] != 'M') {
			return 0;
		}
		int offset = BitConverter.ToInt32(file, 10);
		int headerSize = BitConverter.ToInt32(file, 14);
		int width = BitConverter.ToInt32(file, 18);
		int height = BitConverter.ToInt32(file, 22);
		int bitCount = BitConverter.ToInt16(file, 28);
		int compression = BitConverter.ToInt32(file, 30);
		int rows = Math.Abs(height);
		int stride = Box.RowBytes(width);
		int palette = 14 + headerSize;
		if (headerSize < 40 || bitCount != 1 || compression != 0 || width <= 0 || rows == 0
			|| palette + 8 > file.Length || offset < 0 || (long) offset + (long) stride * rows > file.Length) {
			return 0;
		}

		// Palette entries are blue, green, red, reserved; the darker of the two is ink.
		int ink = (file[palette] + file[palette + 1] + file[palette + 2]
			<= file[palette + 4] + file[palette + 5] + file[palette + 6]) ? 0 : 1;

		int[,] grid = new int[rows, width];
		for (int row = 0; row < rows; row++) {
			int start = offset + stride * (height > 0 ? rows - 1 - row : row);
			for (int col = 0; col < width; col++) {
				int bit = (file[start + col / 8] >> (7 - col % 8)) & 1;
				grid[row, col] = (bit == ink) ? 1 : 0;
			}
		}

		this.Width = width;
		this.Height = rows;
		this.Data.SetData(grid, 1, 0, rows, 0, width);
		return 1;
	}

	/// <summary>
	/// Removes lone specks, ink pixels with no ink among their eight neighbours, and clears the
	/// page's outer frame, so every line cut later has blank borders (Line.Labeling,
	/// Line.GetRegion). Then the margins are found and cleared.
	/// </summary>
	public void Clean() {

		for (int row = 0; row < this.Height; row++) {
			for (int col = 0; col < this.Width; col++) {
				if (row == 0 || col == 0 || row == this.Height - 1 || col == this.Width - 1) {
					this.Data.Reset(row, col);
				}
				else if (this.Data.GetPixel(row, col)) {
					// Removing a lone speck changes no other pixel's neighbourhood, so one pass
					// in place is enough.
					int ink = 0;
					for (int r = row - 1; r <= row + 1; r++) {
						for (int c = col - 1; c <= col + 1; c++) {
							if (this.Data.GetPixel(r, c)) {
								ink++;
							}
						}
					}
					if (ink == 1) {
						this.Data.Reset(row, col);
					}
				}
			}
		}

		this.NoiseIsSmoothed = true;
		this.IdentifyTextMargin();
		this.RemoveNoiseFromMargin();
	}

	/// <summary>
	/// Writes the page as a 1-bit bitmap when fileType is "BMP", with the rows of ToBYTEArray and
	/// a palette of black (index 0) and white (index 1).
	/// </summary>
	public unsafe void MakeFile(sbyte* fileName, string fileType) {

		if (string.Compare(fileType, "BMP", true) != 0) {
			return;
		}
		byte* rows = this.ToBYTEArray();
		try {
			Box.WriteMonochromeBMP(Marshal.PtrToStringAnsi((IntPtr) fileName), this.Width, this.Height, rows);
		}
		finally {
			Marshal.FreeHGlobal((IntPtr) rows);
		}
	}
}
