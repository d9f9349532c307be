''' <summary>
''' A consonant opens a core by taking the CONSONANT slot. Subclasses add the shifter code and the
''' zero-width non-joiner rule for their group.
''' </summary>
Public Class Consonant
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
            ' A state of -1 means no core is open yet, so the consonant skips the checks and
            ' always starts a new core.
            If currentState <> -1 Then


                ' If the graph does not allow C after the current state, the index is returned
                ' unchanged. The consonant is left for the caller to read again once this core
                ' ends.
                If isTerminator(terminatorGraph, currentState) Then

                    '=========
                    'Ro follow preceded script
                    '=========
                    Return (index) '<------------ Exit here, not consume

                End If

                '=========
                'The second consonant consume terminater
                '=========
                If coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing Then
                    ' A core holds only one base consonant. A second one ends the current core and
                    ' is not consumed.
                    Return (index) '<------------ Exit here, not consume
                End If

            End If

            coreBuffer(ConversionCoreBufferInfo.CONSONANT) = Me


            ' Setting state C means the next script is checked against the consonant row of the
            ' graph.
            currentState = TerminatorGraphInfo.C

            ' Returning index + 1 tells the caller that this script was consumed.
            Return (index + 1)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    '=========================================
    'Leave it here even this class not use
    '=========================================
    Public Function combineCore(ByVal coreBuffer() As KhmerScript) As String

        Dim core_ As String = ""

        Try
            ' The output order is the base consonant, then each subscript as COEUNG plus its
            ' consonant, then the shifter last. For example: base, COEUNG, sub1, COEUNG, sub2,
            ' shifter. Empty slots are skipped.
            core_ = ChrW(khmerUnicode)


            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing) Then
                'Khmer Version
                core_ &= ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
            End If

            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing) Then
                'Khmer Version
                core_ &= ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
            End If

            If (coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing) Then

                '=========
                'Consonant Shifter just have two worlds
                '=========
                core_ &= ChrW(coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)

            End If

            Return core_

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    '=========================================
    'For Ro
    'For Boo Schana
    '=========================================
    Public Overridable Function getShifter() As Integer
        ' 0 means no shifter group. Subclasses return their shifter code point.
        Return 0
    End Function


    '=========================================
    'Core render consonant
    'Base Class, Definition factory
    'Render only when currentState is Null
    'Replace in this state
    '=========================================
    Public Overridable Function getZeroNonJoiner(ByVal vowelBuffer() As KhmerScript, ByVal shifter As KhmerScript) As String
        ' A consonant with no shifter group never needs a zero-width non-joiner.
        Return ""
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
            If terminatorGraph(currentState, TerminatorGraphInfo.C) Then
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
