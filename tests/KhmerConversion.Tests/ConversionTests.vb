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

    ' QU followed by TRIISAP is one letter, QUK: the shifter is taken with it and not written again.
    <Theory>
    <InlineData("Limon S1", "}/")>
    <InlineData("Khek", "}/")>
    <InlineData("Ac", "}/")>
    <InlineData("FK", "\}")>
    <InlineData("An", "\}")>
    Public Sub ToUnicodeMergesQuWithTriisap(ByVal fontName As String, ByVal text As String)
        Assert.Equal(ChrW(&H17A8), controller.toUnicode(New FormatString(text, fontName)).sentence)
    End Sub

    ' PO, AA and NIKAHIT are how NYO is typed before a vowel ("ញុំ"); before a consonant they stay.
    <Theory>
    <InlineData("Limon S1", "BaMu", "ញុំ")>
    <InlineData("Limon S1", "BaMk", "ពាំក")>
    <InlineData("Khek", "BaMk", "ពាំក")>
    <InlineData("FK", "BaMk", "ពាំក")>
    <InlineData("Ac", "BaMk", "ពាំក")>
    <InlineData("An", "BaMk", "ពាំក")>
    Public Sub ToUnicodeReadsPoAaNikahitAsNyoOnlyBeforeAVowel(ByVal fontName As String, ByVal text As String, ByVal expected As String)
        Assert.Equal(expected, controller.toUnicode(New FormatString(text, fontName)).sentence)
    End Sub

    ' NYO_ANG that opens the text has no BA before it, so it is PO and AA.
    <Theory>
    <InlineData("Ac")>
    <InlineData("An")>
    Public Sub ToUnicodeReadsNyoAngAtTheStart(ByVal fontName As String)
        Assert.Equal("ពា", controller.toUnicode(New FormatString("j", fontName)).sentence)
    End Sub

    <Fact>
    Public Sub ToUnicodeReturnsTextOfAnUnknownFontUnchanged()
        Dim input As New FormatString("es" & ChrW(&HB3) & "h^", "Times New Roman")
        Assert.Same(input, controller.toUnicode(input))
    End Sub

    ' A refused map is let go of: the file can be written again straight after.
    <Theory>
    <InlineData("# Limon" & vbLf & "006B 1780 1" & vbLf, "NOT PLC FILE")>
    <InlineData("# Author : TordeTec Cambodia" & vbLf & "0010 1780 1" & vbLf, "0020(HEX)")>
    Public Sub EngineRefusesAMapWithoutItsHeaderOrWithAControlCode(ByVal map As String, ByVal message As String)
        Dim path As String = System.IO.Path.GetTempFileName()
        Try
            File.WriteAllText(path, map)
            Dim ex As Exception = Assert.Throws(Of Exception)(Function() New Engine(path))
            Assert.Contains(message, ex.Message)
            File.WriteAllText(path, "")
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ExtractDataKeepsAnExistingFile()
        ' ExtractData writes beside the library here: the test domain has no entry assembly.
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(ExtractData).Assembly.Location), "terminatorGraph.dat")
        Dim original As String = File.ReadAllText(path)
        Try
            File.WriteAllText(path, original & "# kept" & vbLf)
            Dim extract As New ExtractData()
            Assert.Equal(original & "# kept" & vbLf, File.ReadAllText(path))
        Finally
            File.WriteAllText(path, original)
        End Try
    End Sub
End Class
