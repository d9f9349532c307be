Public Class EastSubscriptSet
    'Khmer Script 15
    '------------------------------East Subscript --------------------------------
    ' Subscript which start at the East
    Public Shared SUBSCRIPT_YOR As Integer = 6041       'Fallowing Consonant
End Class
