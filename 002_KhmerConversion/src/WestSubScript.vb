''' <summary>
''' Puts a west subscript into the second subscript slot of the core buffer when the terminator
''' graph allows WSS after the current state and that slot is still empty. render returns index + 1
''' when it takes the element and returns index unchanged when it declines it.
''' </summary>
Public Class WestSubScript
    Inherits SubScript

    Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
#Region "Instruction of WestSubScript Class "
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Try
            ' State -1 means nothing has been placed yet, so the slot is taken without consulting
            ' the graph.
            If currentState <> -1 Then
                If isTerminator(terminatorGraph, currentState) Then
                    Return index
                ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then
                    Return index
                End If
            End If
            coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
            currentState = TerminatorGraphInfo.WSS
            Return index + 1
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Function

#End Region

#Region "Private Method "
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean

        Try
            ' A True cell means WSS may follow the current state, so the state is not a
            ' terminator.
            If terminatorGraph(currentState, TerminatorGraphInfo.WSS) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Function
#End Region

End Class
