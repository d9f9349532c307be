''' <summary>
''' Pairs a character code with the type byte that getKhmerScript uses to pick a class.
''' </summary>
Public Class UnicodeWithType
  Public code As Integer
  Public type As Byte
  Public Sub New(ByVal code As Integer, ByVal type As Byte)
    Me.code = code
    Me.type = type
  End Sub
End Class
