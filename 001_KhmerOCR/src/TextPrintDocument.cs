/*
 * Prints a text in one font as pages of whole lines, one text line per printed line. Printing
 * begins by splitting the text on newlines and resetting a shared line index. Each page event
 * continues from that index and asks for another page while lines remain.
 */
using System;
using System.Drawing.Printing;
using System.Drawing;

public class TextPrintDocument : PrintDocument
{

    private Font printFont;
    private string textToPrint;
    private string[] lines;
    /// <summary>
    /// Index of the next line to draw, carried from one page event to the next.
    /// </summary>
    private int lineCount;

    public TextPrintDocument(string textToPrint, Font font):base()
    {
        this.textToPrint = textToPrint;
        this.printFont = font;
        this.lineCount = 0;
    }

    public TextPrintDocument(string textToPrint):base()
    {
        this.textToPrint = textToPrint;
        this.lineCount = 0;
    }

    public TextPrintDocument():base()
    {
        this.textToPrint = "";
        this.lineCount = 0;
    }

    public Font PrintFont
    {
        get { return printFont; }
        set { printFont = value; }
    }

    public string TextToPrint
    {
        get { return textToPrint; }
        set { textToPrint = value; }
    }

    protected override void OnPrintPage(PrintPageEventArgs e)
    {
        base.OnPrintPage(e);

        Graphics g = e.Graphics;

        float x = e.MarginBounds.Left;
        float y = e.MarginBounds.Top;
        // Line spacing is the font's height measured on this page's graphics.
        float fontHeight = printFont.GetHeight(g);
        // Only whole lines fit: a 100-unit margin height with 15-unit lines gives 6.67, so six
        // lines are drawn. A line taller than the margin height still gets a page of its own.
        float lineCountPerPage = (float)Math.Max(1.0, Math.Floor(e.MarginBounds.Height / fontHeight));
        int i = 0;

        while (i < lineCountPerPage &&
            this.lineCount < this.lines.Length)
        {
            g.DrawString(this.lines[this.lineCount], printFont,
                Brushes.Black, x, i * fontHeight + y);
            this.lineCount++;
            i++;
        }
        // While lines remain, the print system raises another page event that resumes at
        // lineCount.
        if (this.lineCount < this.lines.Length)
        {
            e.HasMorePages = true;
        }
        else
        {
            e.HasMorePages = false;
        }
    }

    protected override void OnBeginPrint(PrintEventArgs e)
    {
        base.OnBeginPrint(e);
        // Only '\n' splits lines, so a preceding '\r' stays at the end of its line.
        this.lines = this.textToPrint.Split('\n');
        this.lineCount = 0;
    }

    protected override void OnEndPrint(PrintEventArgs e)
    {
        base.OnEndPrint(e);
    }
}
