''' <summary>
''' Holds the AVAKRAHASANYA code as a shared integer field.
''' </summary>
Public Class SignSet
  Public Shared AVAKRAHASANYA As Integer = &H17DC
End Class
