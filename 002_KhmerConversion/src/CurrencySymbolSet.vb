''' <summary>
''' Holds the Khmer riel currency symbol's Unicode code point as a shared integer.
''' </summary>
Public Class CurrencySymbolSet
    Public Shared RIEL As Integer = &H17DB
End Class
