''' <summary>
''' Holds SRAK_A_ANG, the one shared east-vowel code; it is not ReadOnly.
''' </summary>
Public Class EastVowelSet
    Public Shared SRAK_A_ANG As Integer = 6070
End Class
