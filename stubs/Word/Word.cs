// SCAFFOLD: to be completed (issue 7).
namespace Microsoft.Office.Interop.Word
{
    public class ApplicationClass
    {
        public Documents Documents = new Documents();
        public Selection Selection = new Selection();
        public void Quit(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }
    public class Documents
    {
        public DocumentClass Add(ref object template, ref object newTemplate, ref object documentType, ref object visible) { return new DocumentClass(); }
    }
    public class Selection
    {
        public void TypeText(string text) { }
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
        public Range Range(ref object start, ref object end) { return new Range(); }
        public void SaveAs(ref object fileName, ref object a, ref object b, ref object c, ref object d, ref object e, ref object f, ref object g, ref object h, ref object i, ref object j, ref object k, ref object l, ref object m, ref object n, ref object o) { }
        public void Close(ref object saveChanges, ref object originalFormat, ref object routeDocument) { }
    }
}
