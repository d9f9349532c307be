''' <summary>
''' Numbers the script positions; each value serves both as a state and as an index into either
''' dimension of the terminator graph.
''' </summary>
Public Class TerminatorGraphInfo
  Public Shared C As Byte = 0
  Public Shared CS As Byte = 1
  Public Shared WV As Byte = 2
  Public Shared NV As Byte = 3
  Public Shared SV As Byte = 4
  Public Shared EV As Byte = 5
  Public Shared WSS As Byte = 6
  Public Shared SSS As Byte = 7
  Public Shared ESS As Byte = 8
  Public Shared VS As Byte = 9
End Class
