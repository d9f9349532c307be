/*
 * Holds one binarised text line, splits it into character boxes and turns each character into DCT
 * feature vectors. SetData copies the line's pixels into a Box and sizes a ConnectedComponent with
 * one node per pixel. Segment then runs Labeling, which labels every ink pixel and merges touching
 * ones through that tree, and uses GetRegion to cut one Box per label. SortCharacter can reorder
 * the boxes by their first column, and GetFeatureVectors frames a box and computes its DCT
 * coefficients.
 */
using System;

public class Line : IDisposable
{
    private Box Data;
    private Box[] characterData;
    /// <summary>
    /// Union-find with one node per pixel of Data, in row-major order; SetData creates it and
    /// Labeling fills it.
    /// </summary>
    private ConnectedComponent Tree;
    private int numOfCharacter;
    private int lineNumber;
    /// <summary>
    /// Frame height in rows (FrameSizeX) and frame width in columns (FrameSizeY), used for feature
    /// extraction.
    /// </summary>
    private int FrameSizeX;
    private int FrameSizeY;
    /// <summary>
    /// Per-pixel labels of Data after Labeling: 0 for blank cells, the merged region label for ink.
    /// </summary>
    protected int[,] Labels;
    /// <summary>
    /// Frames cover the width in steps of FrameSizeY, rounding up: width 20 with FrameSizeY 8 gives
    /// 2 full frames plus 1 for the leftover 4 columns, so 3. pad is how many rows the frame height
    /// exceeds the character height, e.g. 16 - 10 = 6, and it is negative when the character is
    /// taller. FrameSizeY must not be zero.
    /// </summary>
    protected unsafe int CalculateFrames(int Height, int Width, int FrameSizeX, int FrameSizeY, int* pad)
    {
        int extraFrame = 0;
        if ((Width % FrameSizeY) != 0)
        {
            extraFrame = 1;
        }
        *pad = FrameSizeX - Height;
        return ((Width / FrameSizeY) + extraFrame);
    }
    /// <summary>
    /// Returns the unscaled two-dimensional DCT-II coefficient (h, w) of one frame, with pi taken
    /// as 3.1416. It sums value × cos((2·row+1)·h·pi / (2·FrameSizeX)) × cos((2·col+1)·w·pi /
    /// (2·FrameSizeY)) over all cells. For h = w = 0 both cosines are 1, so the result is the
    /// number of ink cells.
    /// </summary>
    protected float ComputeDct(float[,] dctData, int h, int w, int FrameSizeX, int FrameSizeY)
    {
        float sum = 0;
        for (int row = 0; row < FrameSizeX; row++)
        {
            // The row factor depends only on row and h, so it is computed once per row.
            double rowFactor = Math.Cos(((2 * row + 1) * h * 3.1416) / (FrameSizeX << 1));
            double colDivisor = FrameSizeY << 1;
            for (int col = 0; col < FrameSizeY; col++)
            {
                sum = ((float)(((dctData[row, col] * rowFactor) * Math.Cos((2 * col + 1) * w * 3.1416 / colDivisor)) + sum));
            }
        }
        return sum;
    }

    /// <summary>
    /// Feature vectors of the character at index, one per frame of FrameSizeX rows by FrameSizeY columns
    /// taken from left to right (CalculateFrames gives the count). The pad rows are split above
    /// and below the character, the odd row below, so a negative pad crops it evenly; columns past
    /// its width in the last frame are blank. A vector holds the DCT coefficients (h, w) for h
    /// below 6 and w below 3, in that order: 18 values.
    /// </summary>
    public unsafe float[][] GetFeatureVectors(int index)
    {
        const int dctRows = 6;
        const int dctColumns = 3;
        Box character = this.characterData[index];
        int pad;
        int frames = this.CalculateFrames(character.GetHeight(), character.GetWidth(), this.FrameSizeX, this.FrameSizeY, &pad);
        // pad / 2 rounds toward zero. Pad 6 puts 3 blank rows above; pad 5 gives 2 above and 3
        // below. Pad -3 gives top -1, so frame row 0 reads character row 1, cropping one row above
        // and two below.
        int top = pad / 2;
        float[][] vectors = new float[frames][];
        // One buffer serves every frame; each cell is rewritten for each frame, so nothing carries
        // over.
        float[,] dctData = new float[this.FrameSizeX, this.FrameSizeY];
        for (int frame = 0; frame < frames; frame++)
        {
            for (int row = 0; row < this.FrameSizeX; row++)
            {
                for (int col = 0; col < this.FrameSizeY; col++)
                {
                    // GetPixel returns false outside the character, which supplies the blank pad
                    // rows and the blank columns past its width.
                    dctData[row, col] = character.GetPixel(row - top, (frame * this.FrameSizeY) + col) ? 1f : 0f;
                }
            }
            float[] vector = new float[dctRows * dctColumns];
            for (int h = 0; h < dctRows; h++)
            {
                for (int w = 0; w < dctColumns; w++)
                {
                    vector[(h * dctColumns) + w] = this.ComputeDct(dctData, h, w, this.FrameSizeX, this.FrameSizeY);
                }
            }
            vectors[frame] = vector;
        }
        return vectors;
    }

    public Line(int FrameSizeX, int FrameSizeY)
    {
        this.Labels = null;
        this.numOfCharacter = 0;
        this.lineNumber = 0;
        this.Data = new Box();
        this.Tree = null;
        this.characterData = null;
        this.FrameSizeX = FrameSizeX;
        this.FrameSizeY = FrameSizeY;
    }

    /// <summary>
    /// Leaves both frame sizes at 0, so CalculateFrames would divide by zero if GetFeatureVectors
    /// were called on such a line.
    /// </summary>
    public Line()
    {
        this.Labels = null;
        this.numOfCharacter = 0;
        this.lineNumber = 0;
        this.Data = new Box();
        this.Tree = null;
        this.characterData = null;
        this.FrameSizeX = 0;
        this.FrameSizeY = 0;
    }

    /// <summary>
    /// Disposes the line box and every character box; Tree and Labels are left to the garbage
    /// collector.
    /// </summary>
    private void ReleaseResources()
    {
        IDisposable data = this.Data;
        if (data != null)
        {
            data.Dispose();
        }
        if (this.characterData != null)
        {
            for (int i = 0; i < this.characterData.Length; i++)
            {
                IDisposable character = this.characterData[i];
                if (character != null)
                {
                    character.Dispose();
                }
            }
        }
        this.characterData = null;
    }

    /// <summary>
    /// Two-pass labelling with 8-connectivity. The first pass scans row by row and checks the four
    /// neighbours already visited: left, upper-left, up and upper-right. A pixel with none of them
    /// inked gets a new label. Otherwise it takes the smallest neighbour label, and its set is
    /// united with each labelled neighbour's. Needs a fresh Tree from SetData, since every pixel
    /// adds one node to the fixed pool.
    /// </summary>
    public void Labeling()
    {
        Box data = this.Data;
        int width = data.GetWidth();
        int height = data.GetHeight();
        int nextLabel = 1;
        // Steps back to each neighbour, in the same order as the neighbours array: neighbour k
        // sits at (row - offsets[k,0], col - offsets[k,1]), so k = 3 gives (row - 1, col + 1).
        int[,] offsets = new int[4, 2];
        offsets[0, 0] = 0;
        offsets[0, 1] = 1;
        offsets[1, 0] = 1;
        offsets[1, 1] = 1;
        offsets[2, 0] = 1;
        offsets[2, 1] = 0;
        offsets[3, 0] = 1;
        offsets[3, 1] = -1;
        this.Labels = new int[height, width];
        for (int row = 0; row < height; row++)
        {
            for (int col = 0; col < width; col++)
            {
                this.Labels[row, col] = 0;
            }
        }
        for (int row = 0; row < height; row++)
        {
            for (int col = 0; col < width; col++)
            {
                // Each pixel, ink or blank, adds exactly one node in row-major order. The node for
                // (row, col) therefore has index row * width + col, which the Union and
                // FindRootLabel calls rely on.
                if (!this.Data.GetPixel(row, col))
                {
                    this.Tree.AddElement();
                }
                else
                {
                    this.Tree.AddElement(nextLabel, row, col);
                    bool[] neighbours = new bool[4];
                    neighbours[0] = this.Data.GetPixel(row, col - 1);
                    neighbours[1] = this.Data.GetPixel(row - 1, col - 1);
                    neighbours[2] = this.Data.GetPixel(row - 1, col);
                    neighbours[3] = this.Data.GetPixel(row - 1, col + 1);
                    bool hasNeighbour = false;
                    for (int k = 0; k < neighbours.Length; k++)
                    {
                        if (neighbours[k])
                        {
                            hasNeighbour = true;
                            break;
                        }
                    }
                    // A pixel with no inked neighbour starts a new region.
                    if (!hasNeighbour)
                    {
                        nextLabel = nextLabel + 1;
                        this.Labels[row, col] = nextLabel;
                    }
                    else
                    {
                        int[] neighbourLabels = new int[4];
                        // A neighbour off the box has no ink and so no label.
                        neighbourLabels[0] = neighbours[0] ? this.Labels[row, col - 1] : 0;
                        neighbourLabels[1] = neighbours[1] ? this.Labels[row - 1, col - 1] : 0;
                        neighbourLabels[2] = neighbours[2] ? this.Labels[row - 1, col] : 0;
                        neighbourLabels[3] = neighbours[3] ? this.Labels[row - 1, col + 1] : 0;
                        this.Labels[row, col] = this.MinLabel(neighbourLabels);
                        for (int k = 0; k < neighbourLabels.Length; k++)
                        {
                            if (neighbourLabels[k] != 0)
                            {
                                int neighbourRow = row - offsets[k, 0];
                                int neighbourCol = col - offsets[k, 1];
                                // Union expects roots, so FindSet is applied to both the
                                // neighbour's index and this pixel's index first.
                                this.Tree.Union(this.Tree.FindSet(neighbourRow * width + neighbourCol), this.Tree.FindSet(row * width + col));
                            }
                        }
                    }
                }
            }
        }
        // Second pass: each ink pixel takes the Label stored on the root of its merged set, so all
        // pixels of one connected region end with the same value.
        for (int row = 0; row < height; row++)
        {
            for (int col = 0; col < width; col++)
            {
                if (this.Labels[row, col] != 0)
                {
                    this.Labels[row, col] = this.Tree.FindRootLabel(row * width + col);
                }
            }
        }
    }

    /// <summary>
    /// Finds the bounding box of the region labelled region_number that contains (row, col). It
    /// starts from border lines at row ± 1 and col ± 1 and pushes each border outward while it
    /// still holds region cells. It repeats until all four borders hold none, and the box is the
    /// cells strictly inside them. For a region on rows 2–4 and columns 5–7 seeded at (2, 5), it
    /// ends with top 1, bottom 5, left 4, right 8.
    /// </summary>
    public Box GetRegion(int row, int col, int region_number)
    {
        Box region = new Box();
        int top = row - 1;
        int bottom = row + 1;
        int left = col - 1;
        int right = col + 1;
        int topCount;
        int bottomCount;
        int leftCount;
        int rightCount;
        do
        {
            if (top >= 0)
            {
                while (RowIntensity(left, right, top, region_number) > 0)
                {
                    top = top - 1;
                }
            }
            // The intensity counts treat lines outside Labels as empty, so a border that reaches
            // the image edge stops one line past it, e.g. at -1.
            if (bottom <= (this.Data.GetHeight() - 1))
            {
                while (RowIntensity(left, right, bottom, region_number) > 0)
                {
                    bottom = bottom + 1;
                }
            }
            if (left >= 0)
            {
                while (ColIntensity(top, bottom, left, region_number) > 0)
                {
                    left = left - 1;
                }
            }
            if (right <= (this.Data.GetWidth() - 1))
            {
                while (ColIntensity(top, bottom, right, region_number) > 0)
                {
                    right = right + 1;
                }
            }
            topCount = RowIntensity(left, right, top, region_number);
            bottomCount = RowIntensity(left, right, bottom, region_number);
            leftCount = ColIntensity(top, bottom, left, region_number);
            rightCount = ColIntensity(top, bottom, right, region_number);
        }
        while ((topCount != 0) || (bottomCount != 0) || (leftCount != 0) || (rightCount != 0));
        if (((top == 0) && (bottom == 0)) && ((left == 0) && (right == 0)))
        {
            return null;
        }
        // SetData takes exclusive ends, so top + 1 and left + 1 step inside the borders while
        // bottom and right already exclude them. Only cells labelled region_number are set, so
        // other regions inside the box stay blank.
        region.SetData(this.Labels, region_number, top + 1, bottom, left + 1, right);
        return region;
    }

    /// <summary>
    /// Labels the line, then cuts one character box per labelled region. Columns are scanned from
    /// the left, so the boxes come in reading order, by each region's first column. Returns the
    /// number of characters.
    /// </summary>
    public int Segment()
    {
        // Labeling runs on every call and uses the Tree made by SetData.
        this.Labeling();
        this.characterData = new Box[0];
        // Records labels already cut, so each region yields one box even though many of its cells
        // are scanned.
        System.Collections.Hashtable seen = new System.Collections.Hashtable();
        for (int col = 0; col < this.Data.GetWidth(); col++)
        {
            for (int row = 0; row < this.Data.GetHeight(); row++)
            {
                int label = this.Labels[row, col];
                if (label != 0 && !seen.ContainsKey(label))
                {
                    seen.Add(label, label);
                    Box region = this.GetRegion(row, col, label);
                    if (region != null)
                    {
                        Array.Resize(ref this.characterData, this.characterData.Length + 1);
                        this.characterData[this.characterData.Length - 1] = region;
                    }
                }
            }
        }
        this.numOfCharacter = this.characterData.Length;
        return this.numOfCharacter;
    }

    /// <summary>
    /// Exchange sort of the character boxes by Y1, their first column: Order 0 sorts ascending,
    /// Order 1 descending, and any other value leaves the order unchanged. IDs are swapped with the
    /// boxes, so each ID stays with its character. Ascending with Y1 values 30, 10, 20: at i = 0,
    /// 10 swaps to the front; at i = 1, 20 and 30 swap, giving 10, 20, 30.
    /// </summary>
    public unsafe void SortCharacter(int Order, ref string[] IDs, int* IDType)
    {
        if (Order != 0)
        {
            if (Order == 1)
            {
                for (int i = 0; i < this.characterData.Length - 1; i++)
                {
                    for (int j = i + 1; j < this.characterData.Length; j++)
                    {
                        Box current = this.characterData[i];
                        if (current.GetY1() < this.characterData[j].GetY1())
                        {
                            Box temp = new Box(current);
                            this.characterData[i] = null;
                            this.characterData[i] = new Box(this.characterData[j]);
                            this.characterData[j] = null;
                            this.characterData[j] = new Box(temp);
                            string tempId = IDs[i];
                            IDs[i] = IDs[j];
                            IDs[j] = tempId;
                            temp.Dispose();
                        }
                    }
                }
            }
        }
        else
        {
            // This branch bounds its loops by IDs.Length, so IDs needs no more entries than there
            // are boxes.
            for (int i = 0; i < IDs.Length - 1; i++)
            {
                for (int j = i + 1; j < IDs.Length; j++)
                {
                    Box current = this.characterData[i];
                    if (current.GetY1() > this.characterData[j].GetY1())
                    {
                        Box temp = new Box(current);
                        this.characterData[i] = null;
                        this.characterData[i] = new Box(this.characterData[j]);
                        this.characterData[j] = null;
                        this.characterData[j] = new Box(temp);
                        string tempId = IDs[i];
                        IDs[i] = IDs[j];
                        IDs[j] = tempId;
                        temp.Dispose();
                    }
                }
            }
        }
    }
    /// <summary>
    /// Same ordering as the overload above, with no IDs to carry along.
    /// </summary>
    public void SortCharacter(int Order)
    {
        if (Order != 0)
        {
            if (Order == 1)
            {
                for (int i = 0; i < this.characterData.Length - 1; i++)
                {
                    for (int j = i + 1; j < this.characterData.Length; j++)
                    {
                        Box current = this.characterData[i];
                        if (current.GetY1() < this.characterData[j].GetY1())
                        {
                            Box temp = new Box(current);
                            this.characterData[i] = null;
                            this.characterData[i] = new Box(this.characterData[j]);
                            this.characterData[j] = null;
                            this.characterData[j] = new Box(temp);
                            temp.Dispose();
                        }
                    }
                }
            }
        }
        else
        {
            for (int i = 0; i < this.characterData.Length - 1; i++)
            {
                for (int j = i + 1; j < this.characterData.Length; j++)
                {
                    Box current = this.characterData[i];
                    if (current.GetY1() > this.characterData[j].GetY1())
                    {
                        Box temp = new Box(current);
                        this.characterData[i] = null;
                        this.characterData[i] = new Box(this.characterData[j]);
                        this.characterData[j] = null;
                        this.characterData[j] = new Box(temp);
                        temp.Dispose();
                    }
                }
            }
        }
    }
    /// <summary>
    /// Returns the line's own Box, not a copy; disposing it affects this line.
    /// </summary>
    public Box GetData()
    {
        return this.Data;
    }
    public int GetHeight()
    {
        return this.Data.GetHeight();
    }
    public int GetWidth()
    {
        return this.Data.GetWidth();
    }
    /// <summary>
    /// Copies rows x1 to x2 - 1 and columns y1 to y2 - 1 of the page, then makes a
    /// ConnectedComponent with one node per copied pixel for Labeling to fill.
    /// </summary>
    public unsafe void SetData(bool** origData, int x1, int x2, int y1, int y2)
    {
        this.Data.SetOrigLocation(x1, x2, y1, y2);
        this.Data.SetData(origData, x1, x2, y1, y2);
        this.Tree = new ConnectedComponent(this.Data.GetWidth() * this.Data.GetHeight());
    }
    public void MakeFile(string FileName, string FileType)
    {
        this.Data.MakeFile(FileName, FileType);
    }
    public int GetNumberOfCharacter()
    {
        return this.numOfCharacter;
    }
    /// <summary>
    /// Returns the stored box itself; the array exists only after Segment.
    /// </summary>
    public Box GetCharacterData(int index)
    {
        return this.characterData[index];
    }
    /// <summary>
    /// Stores a deep copy, so the caller keeps ownership of NewData.
    /// </summary>
    public void SetCharacterData(Box NewData, int index)
    {
        this.characterData[index] = null;
        this.characterData[index] = new Box(NewData);
    }
    public void SetLineNumber(int lineNumber)
    {
        this.lineNumber = lineNumber;
    }
    public int GetLineNumber()
    {
        return this.lineNumber;
    }
    /// <summary>
    /// Returns the smallest nonzero label, 0 when all labels are 0, and -1 for an empty array. For
    /// {0, 5, 0, 3}, the minimum starts at 0, is replaced by 5 because it is 0, then by 3.
    /// </summary>
    public int MinLabel(int[] labels)
    {
        int minimum = -1;
        if (labels.Length > 0)
        {
            minimum = labels[0];
            for (int i = 1; i < labels.Length; i++)
            {
                int label = labels[i];
                if (label != 0)
                {
                    if ((minimum == 0) || (minimum > label))
                    {
                        minimum = label;
                    }
                }
            }
        }
        return minimum;
    }
    /// <summary>
    /// Counts cells of region_number in one row across columns y1..y2 inclusive; here y1 and y2 are
    /// column bounds. Cells outside Labels count as none.
    /// </summary>
    public int RowIntensity(int y1, int y2, int row, int region_number)
    {
        int count = 0;
        if (row < 0 || row >= this.Labels.GetLength(0))
        {
            return count;
        }
        // The column range is clamped to the grid, so y1 below 0 or y2 past the last column is
        // allowed.
        for (int col = Math.Max(y1, 0); col <= Math.Min(y2, this.Labels.GetLength(1) - 1); col++)
        {
            if (this.Labels[row, col] == region_number)
            {
                count = count + 1;
            }
        }
        return count;
    }
    /// <summary>
    /// Counts cells of region_number in one column across rows x1..x2 inclusive. Cells outside
    /// Labels count as none.
    /// </summary>
    public int ColIntensity(int x1, int x2, int col, int region_number)
    {
        int count = 0;
        if (col < 0 || col >= this.Labels.GetLength(1))
        {
            return count;
        }
        // The row range is clamped the same way.
        for (int row = Math.Max(x1, 0); row <= Math.Min(x2, this.Labels.GetLength(0) - 1); row++)
        {
            if (this.Labels[row, col] == region_number)
            {
                count = count + 1;
            }
        }
        return count;
    }
    /// <summary>
    /// Only the disposing path releases the boxes.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
        if (disposing)
        {
            this.ReleaseResources();
        }
    }

    public void Dispose()
    {
        Dispose(true);
        System.GC.SuppressFinalize(this);
    }
}
