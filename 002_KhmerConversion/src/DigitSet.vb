''' <summary>
''' Shared Unicode code points for the ten Khmer digits, which are consecutive from &amp;H17E0, so
''' digit n is ZERO plus n.
''' </summary>
Public Class DigitSet
    Public Shared ZERO As Integer = &H17E0
    Public Shared ONE As Integer = &H17E1
    Public Shared TWO As Integer = &H17E2
    Public Shared THREE As Integer = &H17E3
    Public Shared FOUR As Integer = &H17E4
    Public Shared FIVE As Integer = &H17E5
    Public Shared SIX As Integer = &H17E6
    Public Shared SEVEN As Integer = &H17E7
    Public Shared EIGHT As Integer = &H17E8
    Public Shared NINE As Integer = &H17E9
End Class
