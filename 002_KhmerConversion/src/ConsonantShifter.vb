''' <summary>
''' A consonant shifter sign attaches to the open core in the CONSONANT_SHIFTER slot.
''' </summary>
Public Class ConsonantShifter
    Inherits KhmerScript


    '=========================================
    'Constructor 
    '=========================================
    Public Sub New(ByVal code As Integer)

        MyBase.New(code)

    End Sub


    '=========================================
    'Public version of render
    '=========================================
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph As Boolean(,)) As Long

        Try

            '=========
            'Begining, consonant shifter never start a core
            '=========
            If currentState = -1 Then

                ' With no open core there is nothing to attach to. The sign is appended straight
                ' to the output and consumed.
                output &= ChrW(khmerUnicode)

                Return (index + 1)

            Else

                ' If the graph does not allow CS after the current state, the index is returned
                ' unchanged. The caller then meets the sign again at the same index.
                If isTerminator(terminatorGraph, currentState) Then
                    '=========
                    'Terminator
                    '=========

                    Return (index) '<------------ Exit here, not consume

                Else

                    'CS: one consonant shifter is terminator
                    If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) Is Nothing Then

                        ' A core holds one shifter. A second shifter is left unconsumed and ends
                        ' the core.
                        coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) = Me

                        Return (index + 1)

                    Else
                        '=========
                        'There is a consonant shifters that mean this is a terminator
                        '=========
                        Return (index) '<------------ Exit here, not consume

                    End If

                End If


            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    '=========================================
    'Core render consonant
    'Base Class, Definition factory
    'Render only when currentState is Null
    'Replace in this state
    '=========================================
    Private Function isTerminator(ByVal terminatorGraph As Boolean(,), ByVal currentState As Integer) As Boolean

        Try
            '======================
            'Look up the graph
            '======================
            If terminatorGraph(currentState, TerminatorGraphInfo.CS) Then
                'terminatorGraph(offset index)(not a terminator)
                Return (False)
            Else
                'vowelGraph(offset index)(terminator)
                Return (True)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
