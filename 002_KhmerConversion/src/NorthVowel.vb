' Represents a vowel placed above the consonant, and render decides whether it joins the cluster
' being built. In direct mode (currentState = -1) it writes its code and advances. Otherwise it
' checks the terminator graph and fills the NOTH_VOWEL slot once, setting the state to NV.
Imports KhmerConversion.DependentVowelSignSet
Imports KhmerConversion.VariousSignSet
Imports KhmerConversion.ConversionVowelBufferInfo
Public Class NorthVowel
  Inherits DependentVowel
  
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
        ' A transition the graph forbids, or an already filled slot, returns index unchanged and
        ' leaves this vowel unconsumed.
        If isTerminator(terminatorGraph, currentState) Then
          res = index
        Else
          If vowelBuffer(NOTH_VOWEL) Is Nothing Then
            vowelBuffer(NOTH_VOWEL) = Me
            res = index + 1
            currentState = TerminatorGraphInfo.NV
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
  ''' Returns True when the graph cell from currentState to NV is False.
  ''' </summary>
  Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
    Try
      If terminatorGraph(currentState, TerminatorGraphInfo.NV) = True Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function

End Class
