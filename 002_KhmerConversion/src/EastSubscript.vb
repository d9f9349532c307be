' Places an east subscript into the cluster being built. With no active state (-1), the subscript
' is written straight to output after COEUNG. Otherwise terminatorGraph decides whether the ESS
' state may follow currentState, and the object fills the first empty one of the two subscript
' slots in coreBuffer. The Long result is the next index to read; returning index itself means
' this item was not consumed.
Imports System

Public Class EastSubscript
    Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim retIndex As Long = 0
        Try
            ' State -1 bypasses the buffers: for example, at index 4 output gains two characters
            ' and 5 is returned.
            If currentState = -1 Then
                output += ChrW(VariousSignSet.COEUNG) + ChrW(Me.khmerUnicode)
                retIndex = index + 1
            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                retIndex = index 'need to let KhmerArray in class convert init this object
            Else
                If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing Then 'can take sub-script at this state
                    coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) = Me
                    currentState = TerminatorGraphInfo.ESS
                    retIndex = index + 1
                ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing Then 'can take next sub-script at this state
                    coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
                    currentState = TerminatorGraphInfo.ESS
                    retIndex = index + 1
                Else
                    retIndex = index 'need to let KhmerArray in class convert init this object
                End If
            End If
            Return retIndex
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.ESS) = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
