''' <summary>
''' Handles a west dependent vowel during rendering and builds the vowel string it forms with the
''' other buffered vowels. render stores the vowel in the west slot of the vowel buffer and moves
''' the state to WV. It does not do this when the terminator graph forbids WV after the current
''' state or when the slot is already filled. combineWith reads the west, north, east and south
''' slots and composes the characters that stand for SRAK_E combinations.
''' </summary>
Public Class WestVowel
    Inherits DependentVowel


    Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
#Region "Instruction of WestVowel "
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim result As Long = 0
        Try
            ' At state -1 the slot is taken unconditionally. Returning index + 1 marks the element
            ' as consumed, and returning index unchanged declines it.
            If currentState = -1 Then
                vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
                currentState = TerminatorGraphInfo.WV
                result = index + 1
            ElseIf isTerminator(terminatorGraph, currentState) Then
                result = index
            ElseIf vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) Is Nothing Then
                vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
                result = index + 1
                currentState = TerminatorGraphInfo.WV
            Else
                result = index
            End If
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

#Region "Combination with konsant and it's subscript "
    ''' <summary>
    ''' Requires the west slot to be filled, because its khmerUnicode is read first and an empty
    ''' slot throws. Only SRAK_E produces output; any other west vowel gives an empty string.
    ''' </summary>
    Public Function combineWith(ByRef vowelBuffer() As KhmerScript) As String
        Dim conbineWith As String = ""

        Try
            'for the case long vowel "E"
            If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_E Then

                ' for they that case e ii is combine to OE then + the subscript 
                ' of the consonant
                If Not vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) Is Nothing AndAlso _
                    vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_II Then
                    ' E with north II composes to OE, followed by any east vowel and then any
                    ' south vowel, so E + II + a south vowel gives OE then that south vowel.
                    conbineWith = ChrW(DependentVowelSignSet.SRAK_OE)
                    If Not vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then
                        conbineWith = conbineWith + ChrW(vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode)
                    End If
                    If Not vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing Then
                        conbineWith = conbineWith + ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
                    End If

                ElseIf Not vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then
                    ' Without II, the east vowel decides the form: AA turns into OO, while YA, IE
                    ' and AU keep their own character. Any other east vowel makes the whole result
                    ' empty; otherwise the south and then the north vowel are appended.
                    Select Case vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode

                        Case DependentVowelSignSet.SRAK_YA
                            conbineWith = ChrW(DependentVowelSignSet.SRAK_YA)
                        Case DependentVowelSignSet.SRAK_IE
                            conbineWith = ChrW(DependentVowelSignSet.SRAK_IE)
                        Case DependentVowelSignSet.SRAK_AA
                            conbineWith = ChrW(DependentVowelSignSet.SRAK_OO)
                        Case DependentVowelSignSet.SRAK_AU
                            conbineWith = ChrW(DependentVowelSignSet.SRAK_AU)
                        Case Else
                            Return ""
                    End Select
                    If Not vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing Then
                        conbineWith = conbineWith + ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
                    End If
                    If Not vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) Is Nothing Then
                        conbineWith = conbineWith + ChrW(vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode)
                    End If
                Else
                    conbineWith = ""
                End If
            Else
                conbineWith = ""
            End If
            Return conbineWith
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

#End Region

#Region "Private Property "
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean
        Try
            ' A True cell means WV may follow the current state; a False cell makes isTerminator
            ' report True.
            If terminatorGraph(currentState, TerminatorGraphInfo.WV) Then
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
