' Represents a sign such as TOANDAKHIAT and follows the same render protocol as the dependent
' vowels, storing itself in the VARIOUS_SIGN vowel slot.
Imports KhmerConversion.ConversionVowelBufferInfo
Public Class VariousSign
  Inherits KhmerScript

  Public Sub New(ByVal code As Integer)
    MyBase.New(code)
  End Sub
  Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
    Try
      Dim res As Long = 0
      If currentState = -1 Then
        output += ChrW(khmerUnicode)
        res = index + 1
      Else
        If isTerminator(terminatorGraph, currentState) Then
          res = index
        Else
          ' Unlike the vowels, filling the slot leaves currentState unchanged, so the next script
          ' is checked against the state from before this sign.
          If vowelBuffer(VARIOUS_SIGN) Is Nothing Then
            vowelBuffer(VARIOUS_SIGN) = Me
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
  ''' True when the graph has no edge from currentState to VS.
  ''' </summary>
  Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
    Try
      If terminatorGraph(currentState, TerminatorGraphInfo.VS) = True Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
End Class
