''' <summary>
''' Holds a sentence with the name of its font. The parameterless constructor sets both to empty
''' strings. getCharacter copies the whole sentence on each call, and an index outside 0 to length -
''' 1 throws IndexOutOfRangeException.
''' </summary>
Public Class FormatString
    Dim _sentence As String
    Dim _fontName As String

    Public Function getCharacter(ByVal index As Integer) As Char
        Dim charArr As Char()
        charArr = _sentence.ToCharArray()
        Return charArr(index)
    End Function

    Public Property sentence() As String
        Get
            Return _sentence
        End Get
        Set(ByVal Value As String)
            _sentence = Value
        End Set
    End Property
    Public Property fontName() As String
        Get
            Return _fontName
        End Get
        Set(ByVal Value As String)
            _fontName = Value
        End Set
    End Property
    Public Sub New(ByVal sentence_ As String, ByVal fontName_ As String)

        _sentence = sentence_

        _fontName = fontName_
    End Sub

    Public Sub New()
        _sentence = ""
        _fontName = ""
    End Sub
End Class
