// A plain stand-in for Microsoft.Office.Interop.Word, with only the members KhmerOCR calls. No
// Word runs: the text typed into the document is kept, and SaveAs writes it, in the font name and
// size set on the document's range, as an RTF file that Word opens.
using System;
using System.IO;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    public class ApplicationClass
    {
        public Documents Documents;
        public Selection Selection = new Selection();
        public ApplicationClass() { Documents = new Documents(Selection); }
        public void Quit(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }
    public class Documents
    {
        private Selection selection;
        public Documents(Selection selection) { this.selection = selection; }
        // The selection of a new document is at its start, so the text typed next goes into it.
        public DocumentClass Add(ref object template, ref object newTemplate, ref object documentType, ref object visible) { selection.Document = new DocumentClass(); return selection.Document; }
    }
    public class Selection
    {
        internal DocumentClass Document;
        public void TypeText(string text) { Document.Text.Append(text); }
    }
    public class Font
    {
        public string Name;
        public float Size;
    }
    public class Range
    {
        public Font Font = new Font();
    }
    public class DocumentClass
    {
        internal StringBuilder Text = new StringBuilder();
        private Range range = new Range();
        // The whole document is one range, so the font set on it is the font of all the text.
        public Range Range(ref object start, ref object end) { return range; }
        public void SaveAs(ref object fileName, ref object fileFormat, ref object lockComments, ref object password, ref object addToRecentFiles, ref object writePassword, ref object readOnlyRecommended, ref object embedTrueTypeFonts, ref object saveNativePictureFormat, ref object saveFormsData, ref object saveAsAOCELetter, ref object encoding, ref object insertLineBreaks, ref object allowSubstitutions, ref object lineEnding, ref object addBiDiMarks)
        {
            StringBuilder rtf = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 " + range.Font.Name + @";}}\f0\fs" + (int)Math.Round(range.Font.Size * 2) + " ");
            foreach (char ch in Text.ToString())
            {
                if (ch == '\\' || ch == '{' || ch == '}') rtf.Append('\\').Append(ch);
                else if (ch == '\n') rtf.Append("\\par\r\n");
                else if (ch == '\t') rtf.Append("\\tab ");
                else if (ch > 127) rtf.Append("\\u").Append((short)ch).Append('?');
                else if (ch != '\r') rtf.Append(ch);
            }
            File.WriteAllText((string)fileName, rtf.Append('}').ToString(), Encoding.ASCII);
        }
        public void Close(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }
}
