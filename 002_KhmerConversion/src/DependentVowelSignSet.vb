''' <summary>
''' Describes the composition of depending vowels, also named Vowel Signs. All the constants defined in this class represent
''' the symbols themselves. They act as elements of the decomposed string array, or destination tags for unknown characters in
''' a string using to-the-point conversion.
''' </summary>
Public Class DependentVowelSignSet
    ''' <summary>
    ''' Unicode Khmer vowel signs U+17B6 to U+17C5. SRAK_OY, U+17B1, lies outside that run.
    ''' </summary>
    Public Shared SRAK_AA As Integer = &H17B6
    Public Shared SRAK_I As Integer = &H17B7
    Public Shared SRAK_II As Integer = &H17B8
    Public Shared SRAK_Y As Integer = &H17B9
    Public Shared SRAK_YY As Integer = &H17BA
    Public Shared SRAK_U As Integer = &H17BB
    Public Shared SRAK_UU As Integer = &H17BC
    Public Shared SRAK_UA As Integer = &H17BD
    Public Shared SRAK_OE As Integer = &H17BE
    Public Shared SRAK_YA As Integer = &H17BF
    Public Shared SRAK_IE As Integer = &H17C0
    Public Shared SRAK_E As Integer = &H17C1
    Public Shared SRAK_AE As Integer = &H17C2
    Public Shared SRAK_AI As Integer = &H17C3
    Public Shared SRAK_OO As Integer = &H17C4
    Public Shared SRAK_AU As Integer = &H17C5
    Public Shared SRAK_OY As Integer = &H17B1
End Class
