Imports System.IO
Imports Xunit

''' <summary>
''' Runs ConversionController.toUnicode for each font family. The data files it reads are written
''' beside the test host on first use (ExtractData).
''' </summary>
Public Class ConversionTests
    Private Shared ReadOnly controller As New ConversionController()

    ' "ស្នេហ៍ គ្រោះ" as typed in each family: the west vowel first, then the consonant, the
    ' subscript NO and the sign; then the west vowel, the west subscript RO, KO, AA and REAHMUK.
    <Theory>
    <InlineData("Limon S1", "es" & ChrW(&HB3) & "h^ e" & ChrW(&HBA) & "KaH")>
    <InlineData("ABC-TEXT", "es" & ChrW(&HD3) & "h"" e" & ChrW(&HDA) & "KaH")>
    <InlineData("ABC-TEXTA", "es" & ChrW(&HB4) & "h"" e" & ChrW(&HBB) & "KaH")>
    <InlineData("Khek", "es" & ChrW(&HB3) & "h^ e" & ChrW(&HBA) & "KaH")>
    <InlineData("FK", "es" & ChrW(&HB5) & "h"" e" & ChrW(&HBC) & "KaH")>
    <InlineData("Bh", "es" & ChrW(&HB4) & "h^ e" & ChrW(&HBB) & "KaH")>
    <InlineData("Sh", "es" & ChrW(&HB4) & "h^ e" & ChrW(&HBB) & "KaH")>
    <InlineData("AP", "es" & ChrW(&HC3) & "h"" e" & ChrW(&HCA) & "KaH")>
    <InlineData("NO", "es" & ChrW(&HC3) & "h"" e" & ChrW(&HCA) & "KaH")>
    <InlineData("VO", "es" & ChrW(&HB4) & "h^ e" & ChrW(&HBB) & "KaH")>
    <InlineData("Ac", "es" & ChrW(&HB3) & "h^ e" & ChrW(&HBA) & "KaH")>
    <InlineData("An", "es" & ChrW(&HC2) & "h"" e" & ChrW(&HC9) & "KaH")>
    Public Sub ToUnicodeConvertsEachFamily(ByVal fontName As String, ByVal text As String)
        Dim result As FormatString = controller.toUnicode(New FormatString(text, fontName))
        Assert.Equal("ស្នេហ៍ គ្រោះ", result.sentence)
    End Sub

    <Fact>
    Public Sub ToUnicodeReturnsTextOfAnUnknownFontUnchanged()
        Dim input As New FormatString("es" & ChrW(&HB3) & "h^", "Times New Roman")
        Assert.Same(input, controller.toUnicode(input))
    End Sub

    <Fact>
    Public Sub EngineRefusesAMapWithoutItsHeader()
        Dim path As String = System.IO.Path.GetTempFileName()
        Try
            File.WriteAllText(path, "# Limon" & vbLf & "006B 1780 1" & vbLf)
            Dim ex As Exception = Assert.Throws(Of Exception)(Function() New Engine(path))
            Assert.Contains("NOT PLC FILE", ex.Message)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ExtractDataKeepsAnExistingFile()
        ' ExtractData writes beside the library here: the test domain has no entry assembly.
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(ExtractData).Assembly.Location), "terminatorGraph.dat")
        Dim original As String = File.ReadAllText(path)
        ' checkHeader leaves its reader to the finalizer; until it runs, the file cannot be written.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Try
            File.WriteAllText(path, original & "# kept" & vbLf)
            Dim extract As New ExtractData()
            Assert.Equal(original & "# kept" & vbLf, File.ReadAllText(path))
        Finally
            File.WriteAllText(path, original)
        End Try
    End Sub
End Class
