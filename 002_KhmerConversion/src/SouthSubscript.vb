' Represents a subscript written below the consonant. In direct mode render writes COEUNG followed
' by its own code, two characters in all. Otherwise it takes the SUB_SCRIPT1 core slot only when
' the terminator graph allows a move from the current state to SSS and the slot is still empty,
' and then it sets the state to SSS.
Imports KhmerConversion.ConversionCoreBufferInfo
Imports KhmerConversion.VariousSignSet
Public Class SouthSubscript
  Inherits SubScript

  Public Sub New(ByVal code As Integer)
    MyBase.New(code)
  End Sub

  Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
    Try
      Dim res As Long = 0
      If currentState = -1 Then
        output += ChrW(COEUNG) & ChrW(khmerUnicode)
        res = index + 1
      Else
        If isTerminator(terminatorGraph, currentState) Then
          res = index
        Else
          If (coreBuffer(SUB_SCRIPT1) Is Nothing) Then
            coreBuffer(SUB_SCRIPT1) = Me
            currentState = TerminatorGraphInfo.SSS
            res = index + 1
          Else
            res = index
          End If
        End If
      End If
      Return res
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' True means the graph has no edge from currentState to SSS, so the cluster ends before this
  ''' subscript.
  ''' </summary>
  Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
    Try
      If terminatorGraph(currentState, TerminatorGraphInfo.SSS) = True Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
End Class
