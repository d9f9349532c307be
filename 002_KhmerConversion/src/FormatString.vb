''' <summary>
''' Holds a piece of legacy-encoded text together with the name of the font it was typed in.
''' </summary>
Public Class FormatString
    Dim stence As String
    Dim fN As String

    ''' <summary>
    ''' Copies the whole string on each call. An index outside 0 to Length - 1 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function getCharacter(ByVal index As Integer) As Char
        Dim charArr As Char()
        charArr = stence.ToCharArray()
        Return charArr(index)
    End Function

    Public Property sentence() As String
        Get
            Return stence
        End Get
        Set(ByVal Value As String)
            stence = Value
        End Set
    End Property
    Public Property fontName() As String
        Get
            Return fN
        End Get
        Set(ByVal Value As String)
            fN = Value
        End Set
    End Property
    Public Sub New(ByVal sentence_ As String, ByVal fontName_ As String)

        stence = sentence_

        fN = fontName_
    End Sub

    ''' <summary>
    ''' Both fields start as empty strings rather than Nothing, so they can be read without a
    ''' null check.
    ''' </summary>
    Public Sub New()
        stence = ""
        fN = ""
    End Sub
End Class
