Imports KhmerConversion

''' <summary>
''' Prints the Unicode form of a text typed in a legacy Khmer font.
''' Usage: Example FONTNAME [TEXT]; without TEXT the text is read from standard input.
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: Example FONTNAME [TEXT]  (TEXT from standard input when left out)")
            Return 1
        End If
        Dim text As String
        If args.Length > 1 Then
            text = args(1)
        Else
            text = Console.In.ReadToEnd().TrimEnd(ControlChars.Cr, ControlChars.Lf)
        End If
        Dim controller As New ConversionController()
        Console.OutputEncoding = New System.Text.UTF8Encoding(False)
        Console.WriteLine(controller.toUnicode(New FormatString(text, args(0))).sentence)
        Return 0
    End Function
End Module
