''' <summary>
''' Byte tags for the kind of a decoded character, read from UnicodeWithType.type. getKhmerScript
''' switches on them to choose a subclass, and the look-ahead helpers test the subscript and vowel
''' tags.
''' </summary>
Public Class KhmerScriptSet
    ' Define Constant Value for each type of Script set
    Public Shared CONSONANT As Byte = 1
    Public Shared SPECIAL_SCRIPT As Byte = 2
    Public Shared INDEPENDENT_SCRIPT As Byte = 3
    Public Shared CONSONANT_SHIFTER As Byte = 4
    Public Shared WEST_SUBSCRIPT As Byte = 5
    Public Shared EAST_SUBSCRIPT As Byte = 6
    Public Shared SOUTH_SUBSCRIPT As Byte = 7
    Public Shared WEST_VOWEL As Byte = 8
    Public Shared EAST_VOWEL As Byte = 9
    Public Shared SOUTH_VOWEL As Byte = 10
    Public Shared NORTH_VOWEL As Byte = 11
    Public Shared VARIOUS_SIGN As Byte = 12
    Public Shared CONSONANT_MUUSIKATOAN As Byte = 14
    Public Shared CONSONANT_TRIISAP As Byte = 13

End Class
