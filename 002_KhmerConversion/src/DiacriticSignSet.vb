''' <summary>
''' Holds the Khmer atthacan sign's Unicode code point as a shared integer.
''' </summary>
Public Class DiacriticSignSet
    Public Shared ATTHACAN As Integer = &H17DD
End Class
