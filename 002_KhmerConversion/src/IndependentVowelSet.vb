''' <summary>
''' Holds the Khmer independent vowel code points U+17A3 to U+17B3 as shared, writable Integer
''' fields. KhekEngine compares decoded codes with QU. When it merges a base glyph with the
''' character after it, it produces QUK, RY, LY or QAI.
''' </summary>
Public Class IndependentVowelSet
    Public Shared QAQ As Integer = &H17A3
    Public Shared QAA As Integer = &H17A4
    Public Shared QI As Integer = &H17A5
    Public Shared QII As Integer = &H17A6
    Public Shared QU As Integer = &H17A7
    Public Shared QUK As Integer = &H17A8
    Public Shared QUU As Integer = &H17A9
    Public Shared QUUV As Integer = &H17AA
    Public Shared RY As Integer = &H17AB
    Public Shared RYY As Integer = &H17AC
    Public Shared LY As Integer = &H17AD
    Public Shared LYY As Integer = &H17AE
    Public Shared QE As Integer = &H17AF
    Public Shared QAI As Integer = &H17B0
    Public Shared QOO1 As Integer = &H17B1
    Public Shared QOO2 As Integer = &H17B2
    Public Shared QAU As Integer = &H17B3
End Class
