''' <summary>
''' Shared Unicode code points of the two Khmer consonant shifter signs.
''' </summary>
Public Class ConsonantShifterSet

    Public Shared MUUSIKATOAN As Integer = &H17C9

    Public Shared TRIISAP As Integer = &H17CA

End Class
