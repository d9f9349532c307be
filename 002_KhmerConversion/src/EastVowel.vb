' Places an east dependent vowel. With state -1 its character alone is appended to output and the
' index advances. Otherwise it goes into the single EAST_VOWEL slot of vowelBuffer and moves
' currentState to EV, provided terminatorGraph allows EV after the current state. When that move
' is disallowed or the slot is already taken, index is returned unchanged, so the vowel is not
' consumed.
Imports System

Public Class EastVowel
    Inherits DependentVowel

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim retIndex As Long = 0
        Try
            If currentState = -1 Then
                output += ChrW(Me.khmerUnicode)
                retIndex = index + 1
            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                retIndex = index
            ElseIf vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then 'can take east vowel at this state
                vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) = Me
                retIndex = index + 1
                currentState = TerminatorGraphInfo.EV
            Else
                retIndex = index
            End If
            Return retIndex
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        Try
            ' A True cell means EV may follow currentState, so the result is its negation; a state
            ' outside the array bounds throws.
            If terminatorGraph(currentState, TerminatorGraphInfo.EV) = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
