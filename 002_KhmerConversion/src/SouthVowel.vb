' Represents a vowel placed below the consonant, following the same render protocol as NorthVowel
' but using the SOUTH_VOWEL buffer slot and the SV state.
Imports KhmerConversion.ConversionVowelBufferInfo
Public Class SouthVowel
    Inherits DependentVowel
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    ''' <summary>
    ''' Returns the next input index. It is index + 1 when the vowel is written or buffered, and
    ''' index when the graph forbids SV after currentState or the slot is already taken, which
    ''' leaves the vowel unconsumed.
    ''' </summary>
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
                    If vowelBuffer(SOUTH_VOWEL) Is Nothing Then
                        vowelBuffer(SOUTH_VOWEL) = Me
                        res = index + 1
                        currentState = TerminatorGraphInfo.SV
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
    ''' Reads row currentState, column SV; a False cell ends the cluster.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.SV) = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
