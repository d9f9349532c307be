''' <summary>
''' Turns a string in a legacy font encoding into a Collection of KhmerScript objects. toCSS walks
''' the string once and asks the Engine loaded from the file for each character's code and type.
''' Composite glyphs are expanded into several elements; other characters go through the look-ahead
''' helpers and the getKhmerScript adapter. The helpers take the loop index by reference, so a merge
''' leaves it on the last character consumed and the loop skips those characters. Failures are
''' re-raised as a plain Exception that carries only the message.
''' </summary>
Public Class KhekEngine
    ''' <summary>
    ''' Supplies the character-to-code lookup for all conversions; it is set once by the
    ''' constructor.
    ''' </summary>
    Private eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            ' A loading error from Engine reaches the caller as a plain Exception with the same
            ' message, so the original exception type cannot be caught.
            eng = New Engine(filename)
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' An empty string gives an empty Collection. Merges can leave fewer items than characters,
    ''' while writeSpecialScript can add several items for one character.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim khmerArray As New Collection
        Dim i As Long
        Try

            For i = 0 To str.Length - 1
                Dim script As KhmerScript
                Dim khmerUni As UnicodeWithType

                khmerUni = eng.getUnicode(str.Chars(i))
                ' Codes above LOW_BOUND are composite glyphs. ILLEGAL_NYO is held back from this
                ' branch so that it reaches catchSpecialCases, where it can merge with a following
                ' subscript NYO.
                If khmerUni.code > SpecialScriptSet.LOW_BOUND And khmerUni.code <> SpecialScriptSet.ILLEGAL_NYO Then
                    Call writeSpecialScript(khmerUni, str, i, khmerArray)
                ElseIf khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                    Call catchIndependentScriptCase(khmerUni, khmerArray, str, i)
                Else
                    Dim catchUni As UnicodeWithType
                    ' The look-ahead may replace the element and advance i before the adapter
                    ' picks the class. An unknown type makes getKhmerScript return Nothing, and
                    ' Nothing is still added.
                    catchUni = catchSpecialCases(khmerUni, str, i)
                    ' Use Adapter to convert the unicode to desired KhmerScript
                    script = getKhmerScript(catchUni)
                    khmerArray.Add(script)
                End If

            Next
            'Next Loop
            Return khmerArray
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Expands one composite glyph into the elements it stands for; for example, SRAK_AM becomes an
    ''' SRAK_AA east vowel followed by a NIKAHIT north vowel.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Dim catchUni As UnicodeWithType
        Try
            Select Case khmerUni.code
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
                Case SpecialScriptSet.BA_AA
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' Catch the Triisap or Uu
                    If i + 1 <= str.Length - 1 Then
                        catchUni = eng.getUnicode(str.Chars(i + 1))
                        Select Case catchUni.code
                            Case ConsonantShifterSet.MUUSIKATOAN, ConsonantShifterSet.TRIISAP
                                khmerArray.Add(New ConsonantShifter(catchUni.code))
                                i += 1
                        End Select
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                ' Same look-ahead as BA_AA, ending with SRAK_AU instead.
                Case SpecialScriptSet.BA_AU
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' Catch the Triisap or Uu
                    If i + 1 <= str.Length - 1 Then
                        catchUni = eng.getUnicode(str.Chars(i + 1))
                        Select Case catchUni.code
                            Case ConsonantShifterSet.MUUSIKATOAN, ConsonantShifterSet.TRIISAP
                                khmerArray.Add(New ConsonantShifter(catchUni.code))
                                i += 1
                        End Select
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))
                Case SpecialScriptSet.SRAK_AM
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))
                ' REAHMUK is added as an IndependentScript, so its render writes it out only while
                ' the state is -1.
                Case SpecialScriptSet.SRAK_AA_REAHMUK
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New IndependentScript(VariousSignSet.REAHMUK))
                ' Any other code above LOW_BOUND stays one SpecialScript with no look-ahead.
                Case Else
                    'Case otherwise
                    khmerArray.Add(New SpecialScript(khmerUni.code))

            End Select
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' i is ByRef here, so look-ahead done by catchSpecialCases moves the position held in toCSS.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            Dim script As KhmerScript
            Dim catchUni As UnicodeWithType
            ' YUUKALEAPINTU becomes CAMNU_PII_KUUK at the start of the string. It also does so
            ' after a space, a tab or a character that maps to &H20. Anywhere else it takes the
            ' normal look-ahead and adapter path.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                ' Proccessing
                If i - 1 >= 0 Then
                    Dim prevUni As UnicodeWithType
                    prevUni = eng.getUnicode(str.Chars(i - 1))
                    If prevUni.code = &H20 OrElse str.Chars(i - 1) = " "c OrElse str.Chars(i - 1) = ControlChars.Tab Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        'Use Adapter to convert from UniCode to KhmerScript
                        catchUni = catchSpecialCases(khmerUni, str, i)
                        script = getKhmerScript(catchUni)
                        khmerArray.Add(script)
                    End If
                Else
                    ' toCSS never passes a negative index, so this branch is reached only with i =
                    ' 0.
                    If i = 0 Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        'Use Adapter to convert from UniCode to KhmerScript
                        catchUni = catchSpecialCases(khmerUni, str, i)
                        script = getKhmerScript(catchUni)
                        khmerArray.Add(script)
                    End If
                End If
            Else
                'Use Adapter to convert from UniCode to KhmerScript
                catchUni = catchSpecialCases(khmerUni, str, i)
                script = getKhmerScript(catchUni)
                khmerArray.Add(script)
            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each helper either returns a replacement and leaves i on the last character it consumed, or
    ''' returns its input with i restored. Codes that have no helper pass through unchanged.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Select Case khmerUni.code
                Case IndependentVowelSet.QU
                    catchSpecialCases = catchQU6055(khmerUni, str, i)
                Case ConsonantSet.BA
                    catchSpecialCases = catchBA6036(khmerUni, str, i)
                Case ConsonantSet.PO
                    catchSpecialCases = catchPO6038(khmerUni, str, i)
                Case SpecialScriptSet.ILLEGAL_NYO
                    catchSpecialCases = catchIllegalNYO(khmerUni, str, i)
                Case Else
                    catchSpecialCases = khmerUni
            End Select
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    Private Function catchIllegalNYO1(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Dim nextUni As UnicodeWithType
            If i < str.Length - 1 Then
                i += 1
                nextUni = eng.getUnicode(str.Chars(i))
                If Not (nextUni.code = ConsonantSet.NYO And nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    ' Case if There is no Couter Pair of Nyo
                    i -= 1
                End If
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If

        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' The result is NYO as a CONSONANT_MUUSIKATOAN; only the movement of i varies. Example:
    ''' ILLEGAL_NYO at 2, followed at 3 by a character that maps to NYO of type SOUTH_SUBSCRIPT,
    ''' leaves i at 3 and the two become one consonant. Any other follower, or none, leaves i at 2.
    ''' </summary>
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Dim nextUni As UnicodeWithType
            If i < str.Length - 1 Then
                i += 1
                nextUni = eng.getUnicode(str.Chars(i))
                ' This test runs before the NYO test, so a following character with code 239 is
                ' never consumed.
                If str.Chars(i) = ChrW(239) Then
                    i -= 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                End If
                If Not (nextUni.code = ConsonantSet.NYO And nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    ' Case if There is no Couter Pair of Nyo
                    i -= 1
                End If
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If

        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
    ''' <summary>
    ''' QU followed by a TRIISAP shifter becomes the single vowel QUK and the shifter is consumed.
    ''' After any other follower, i steps back and QU is returned unchanged.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Dim nextUni As UnicodeWithType

            If i < str.Length - 1 Then
                i += 1
                nextUni = eng.getUnicode(str.Chars(i))
                If nextUni.code = ConsonantShifterSet.TRIISAP Then
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    ' Case if There is no Couter Pair of QU
                    i -= 1
                    Return khmerUni
                End If
            Else
                Return khmerUni

            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' BA followed by NYO of type SOUTH_SUBSCRIPT becomes RY and both characters are consumed. A
    ''' NYO of another type, or any other follower, leaves BA and i as they were.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try


            Dim nextUni As UnicodeWithType
            If i < str.Length - 1 Then
                i += 1
                nextUni = eng.getUnicode(str.Chars(i))
                Select Case nextUni.code
                    Case ConsonantSet.NYO
                        If nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case Else
                        i -= 1
                        Return khmerUni
                End Select
            Else
                Return khmerUni
            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads up to three characters past PO. Subscript NYO gives LY and subscript THO gives QAI,
    ''' each consuming one character. SRAK_AA after PO can turn the pair into a NYO consonant. Any
    ''' other follower returns PO with i back at its start.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Dim nextUni As UnicodeWithType
            Dim thirdUni As UnicodeWithType
            Dim fourthUni As UnicodeWithType
            If i < str.Length - 1 Then
                i += 1
                nextUni = eng.getUnicode(str.Chars(i))
                Select Case nextUni.code
                    Case ConsonantSet.NYO
                        If nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case ConsonantSet.THO
                        If nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    ' PO plus SRAK_AA becomes NYO only when the next character has type
                    ' EAST_SUBSCRIPT, SOUTH_SUBSCRIPT, EAST_VOWEL, SOUTH_VOWEL or NORTH_VOWEL, or
                    ' is NIKAHIT followed by such a character. Otherwise every step taken is
                    ' undone.
                    Case DependentVowelSignSet.SRAK_AA
                        If i < str.Length - 1 Then
                            i += 1
                            thirdUni = eng.getUnicode(str.Chars(i))
                            Select Case thirdUni.code
                                Case VariousSignSet.NIKAHIT
                                    If i < str.Length - 1 Then
                                        i += 1
                                        fourthUni = eng.getUnicode(str.Chars(i))
                                        If fourthUni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse fourthUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse fourthUni.type = KhmerScriptSet.EAST_VOWEL OrElse fourthUni.type = KhmerScriptSet.SOUTH_VOWEL OrElse fourthUni.type = KhmerScriptSet.NORTH_VOWEL Then
                                            ' Example: PO at 5, SRAK_AA at 6, NIKAHIT at 7 and a
                                            ' south vowel at 8 leave i at 6. Only PO and SRAK_AA
                                            ' are absorbed, and toCSS resumes with NIKAHIT at 7.
                                            i -= 2
                                            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                        Else
                                            ' Subtracting 3 returns i to PO, so all three
                                            ' characters read ahead are processed again on their
                                            ' own.
                                            i -= 3
                                            Return khmerUni
                                        End If
                                    Else
                                        i -= 2
                                        Return khmerUni
                                    End If
                                Case Else
                                    If thirdUni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse thirdUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse thirdUni.type = KhmerScriptSet.EAST_VOWEL OrElse thirdUni.type = KhmerScriptSet.SOUTH_VOWEL OrElse thirdUni.type = KhmerScriptSet.NORTH_VOWEL Then
                                        ' A third-place NYO is absorbed too, leaving i on it. If
                                        ' its raw character has code 239, i instead steps back to
                                        ' SRAK_AA, as it does for any other mark.
                                        If thirdUni.code = ConsonantSet.NYO Then
                                            If str.Chars(i) = ChrW(239) Then
                                                i -= 1
                                            End If
                                        Else
                                            i -= 1
                                        End If
                                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                    Else
                                        ' No qualifying mark follows, so i goes from PO + 2 back
                                        ' to PO and PO is kept.
                                        i -= 2
                                        Return khmerUni
                                    End If
                            End Select
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case Else
                        i -= 1
                        Return khmerUni
                End Select
            Else
                Return khmerUni
            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maps each KhmerScriptSet tag to its KhmerScript subclass, with one case per tag, and passes
    ''' the code on unchanged.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Try


            Select Case kCode.type
                Case KhmerScriptSet.CONSONANT
                    Return New Consonant(kCode.code)

                Case KhmerScriptSet.SPECIAL_SCRIPT
                    Return New SpecialScript(kCode.code)

                Case KhmerScriptSet.INDEPENDENT_SCRIPT
                    Return New IndependentScript(kCode.code)

                Case KhmerScriptSet.CONSONANT_SHIFTER
                    Return New ConsonantShifter(kCode.code)

                Case KhmerScriptSet.WEST_SUBSCRIPT
                    Return New WestSubScript(kCode.code)

                Case KhmerScriptSet.EAST_SUBSCRIPT
                    Return New EastSubscript(kCode.code)

                Case KhmerScriptSet.SOUTH_SUBSCRIPT
                    Return New SouthSubscript(kCode.code)

                Case KhmerScriptSet.WEST_VOWEL
                    Return New WestVowel(kCode.code)

                Case KhmerScriptSet.EAST_VOWEL
                    Return New EastVowel(kCode.code)

                Case KhmerScriptSet.SOUTH_VOWEL
                    Return New SouthVowel(kCode.code)

                Case KhmerScriptSet.NORTH_VOWEL
                    Return New NorthVowel(kCode.code)

                Case KhmerScriptSet.VARIOUS_SIGN
                    Return New VariousSign(kCode.code)

                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    Return New ConsonantMuusikatoan(kCode.code)

                Case KhmerScriptSet.CONSONANT_TRIISAP
                    Return New ConsonantTriisap(kCode.code)

                ' An unknown tag yields Nothing, which callers still add to the Collection.
                Case Else
                    Return Nothing
            End Select
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
End Class
