''' <summary>
''' Splits a Khmer string into an ordered Collection of KhmerScript objects, one for each smallest
''' script component. The Engine built from the given file looks up each character's code and type.
''' toCSS walks the string with an index that each helper takes ByRef and moves itself, so a helper
''' that recognises a multi-character pattern consumes the whole pattern in one step. Codes above
''' the special-script bound go to writeSpecialScript and independent scripts go to
''' catchIndependentScriptCase; everything else goes through catchSpecialCases, whose result
''' getKhmerScript turns into the matching KhmerScript subclass. Each method rethrows failures as a
''' plain Exception that carries only the original message.
''' </summary>
Public Class TELTADOREngine
    ''' <summary>
    ''' Lookup engine shared by every method; it is created once in the constructor and maps each
    ''' character to a UnicodeWithType.
    ''' </summary>
    Private eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            ' A failure while building the engine surfaces as a plain Exception with the same
            ' message, so the original exception type is not kept.
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' this method convert Khmer-Unicode string to every particular
    ''' character in that string it reutrn with the collection of khmer script 
    ''' that compose together consider as the CSS smallest thing
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns> Collection that contein smallest khmer component</returns>
    ''' <remarks></remarks>
    Public Function toCSS(ByVal str As String) As Collection
        Dim khmerArray As Collection = New Collection
        ' Position in str. The helpers receive it ByRef and decide how far to move it, which keeps
        ' the loop from revisiting consumed characters.
        Dim i As Long = 0
        Dim khmerUni As UnicodeWithType ' type UnicodeWithType

        Try

            ' An empty string skips the loop and returns an empty collection.
            While i < str.Length ' repeated until i had access every particular character in str
                'comment : create the Unicode with type() it will initiate with the information that get from
                'eng objects.
                khmerUni = eng.getUnicode(str.Chars(i))

                ' The special-script bound is checked before the type, so a code above LOW_BOUND
                ' comes here whatever its type is.
                If khmerUni.code > SpecialScriptSet.LOW_BOUND Then '"comment: khmerScript will be assign by the special script"

                    writeSpecialScript(khmerUni, str, i, khmerArray)
                    ' writeSpecialScript only moves i past a consumed shifter, so this step
                    ' consumes the special character itself; with a shifter the total advance is
                    ' two.
                    i = i + 1
                    'If khmerunicode is an <KeyWord>independent script</KeyWord>, it will be consider as a just one element
                    'so that , we will not pass to invoke catchSpecialCases Function cause it will be route to core function
                    'the most actions will be taking acccount of the single one character
                ElseIf khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                    ' No increment here, because catchIndependentScriptCase advances i on every
                    ' path.
                    catchIndependentScriptCase(khmerUni, khmerArray, str, i)
                Else
                    'comment: This time to catch special case for every character we read from the text
                    Dim result As UnicodeWithType = catchSpecialCases(khmerUni, str, i)

                    ' getKhmerScript returns Nothing for an unmapped type, and that Nothing is
                    ' added to the collection as it is.
                    Dim script As KhmerScript = getKhmerScript(result)
                    khmerArray.Add(script)
                End If

            End While
            Return khmerArray 'return to caller
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Expands one special-script code into its component scripts in reading order. For BA_AA and
    ''' BA_AU it emits BA as ConsonantMuusikatoan, then a shifter if the next character is
    ''' MUUSIKATOAN or TRIISAP, then the east vowel, so the shifter lands between the consonant and
    ''' the vowel. Any other special code becomes a single SpecialScript.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try

            Dim script As KhmerScript
            Select Case khmerUni.code
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    script = New NorthVowel(DependentVowelSignSet.SRAK_I)
                    khmerArray.Add(script)
                    script = New VariousSign(VariousSignSet.TOANDAKHIAT)
                    khmerArray.Add(script)
                Case SpecialScriptSet.BA_AA
                    script = New ConsonantMuusikatoan(ConsonantSet.BA)
                    khmerArray.Add(script)
                    If i + 1 <= str.Length - 1 Then
                        Dim khmerUni1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                        If khmerUni1.code = ConsonantShifterSet.MUUSIKATOAN OrElse khmerUni1.code = ConsonantShifterSet.TRIISAP Then
                            script = New ConsonantShifter(khmerUni1.code)
                            khmerArray.Add(script)
                            ' Consumes the shifter here, and toCSS then adds one for the special
                            ' character: starting at i = 4 ends at 6.
                            i = i + 1
                        End If
                    End If
                    script = New EastVowel(DependentVowelSignSet.SRAK_AA)
                    khmerArray.Add(script)

                Case SpecialScriptSet.BA_AU
                    script = New ConsonantMuusikatoan(ConsonantSet.BA)
                    khmerArray.Add(script)
                    If i + 1 <= str.Length - 1 Then
                        Dim khmerUni1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                        If khmerUni1.code = ConsonantShifterSet.MUUSIKATOAN OrElse khmerUni1.code = ConsonantShifterSet.TRIISAP Then
                            script = New ConsonantShifter(khmerUni1.code)
                            khmerArray.Add(script)
                            i = i + 1
                        End If
                    End If
                    script = New EastVowel(DependentVowelSignSet.SRAK_AU)
                    khmerArray.Add(script)
                Case Else
                    script = New SpecialScript(khmerUni.code)
                    khmerArray.Add(script)
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only YUUKALEAPINTU gets its own handling here; every other independent script goes through
    ''' catchSpecialCases, which also advances i.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                'comment : this conditional will catch the case of KUUK sign at the begining of word
                'Y + KUK ----> VariousSign
                If i - 1 >= 0 Then
                    Dim khmerUniComp1 As UnicodeWithType = eng.getUnicode(str.Chars(i - 1))
                    ' At a word start, where the previous character has code 32 or is a space or
                    ' tab, the sign becomes CAMNU_PII_KUUK and only this character is consumed;
                    ' elsewhere it takes the normal path.
                    If khmerUniComp1.code = 32 OrElse str.Chars(i - 1) = " " OrElse str.Chars(i - 1) = vbTab Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i = i + 1
                    Else
                        Dim result As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                        Dim script As KhmerScript = getKhmerScript(result)
                        khmerArray.Add(script)
                    End If
                ElseIf i = 0 Then
                    ' Position 0 also counts as a word start.
                    khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    i = i + 1
                Else
                    Dim result As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                    Dim script As KhmerScript = getKhmerScript(result)
                    khmerArray.Add(script)
                End If
            Else
                Dim result As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                Dim script As KhmerScript = getKhmerScript(result)
                khmerArray.Add(script)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Sends the characters that can begin a combined form (QU, BA, PO) to their helpers; any other
    ''' character is returned unchanged with i moved past it.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim result As UnicodeWithType
        Try
            Select Case khmerUni.code
                Case IndependentVowelSet.QU
                    result = catchSpecialCaseWithQU(khmerUni, str, i)
                Case ConsonantSet.BA
                    result = catchSpecialCaseWithBA(khmerUni, str, i)
                Case ConsonantSet.PO 'ផ្គរ
                    result = catchSpecialCaseWithPO(khmerUni, str, i)
                Case Else
                    i = i + 1
                    result = khmerUni
            End Select
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Maps the type to the KhmerScript subclass of the same name and passes the code through; a
    ''' type with no case here yields Nothing.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Dim script As KhmerScript
        Try
            Select Case kCode.type
                Case KhmerScriptSet.CONSONANT
                    script = New Consonant(kCode.code)

                Case KhmerScriptSet.SPECIAL_SCRIPT
                    script = New SpecialScript(kCode.code)

                Case KhmerScriptSet.INDEPENDENT_SCRIPT
                    script = New IndependentScript(kCode.code)

                Case KhmerScriptSet.CONSONANT_SHIFTER
                    script = New ConsonantShifter(kCode.code)

                Case KhmerScriptSet.WEST_SUBSCRIPT
                    script = New WestSubScript(kCode.code)

                Case KhmerScriptSet.EAST_SUBSCRIPT
                    script = New EastSubscript(kCode.code)

                Case KhmerScriptSet.SOUTH_SUBSCRIPT
                    script = New SouthSubscript(kCode.code)

                Case KhmerScriptSet.WEST_VOWEL
                    script = New WestVowel(kCode.code)

                Case KhmerScriptSet.EAST_VOWEL
                    script = New EastVowel(kCode.code)

                Case KhmerScriptSet.SOUTH_VOWEL
                    script = New SouthVowel(kCode.code)

                Case KhmerScriptSet.NORTH_VOWEL
                    script = New NorthVowel(kCode.code)

                Case KhmerScriptSet.VARIOUS_SIGN
                    script = New VariousSign(kCode.code)

                Case KhmerScriptSet.CONSONANT_TRIISAP
                    script = New ConsonantTriisap(kCode.code)

                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    script = New ConsonantMuusikatoan(kCode.code)
                Case Else
                    script = Nothing
            End Select
            Return script
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' PO followed by subscript THO folds into independent QAI, and PO followed by subscript NYO
    ''' folds into LY; in both cases the two characters are consumed. When SRAK_AA follows PO,
    ''' catchSpecialCaseNYO decides from the characters after it. Otherwise PO is returned alone and
    ''' i moves by one.
    ''' </summary>
    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            'special case for po
            If i < str.Length - 1 Then

                Dim khmerUniComp1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                'for case POT + TO
                If khmerUniComp1.code = ConsonantSet.THO AndAlso khmerUniComp1.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)

                ElseIf khmerUniComp1.code = ConsonantSet.NYO AndAlso khmerUniComp1.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)

                ElseIf khmerUniComp1.code = DependentVowelSignSet.SRAK_AA Then
                    ' j starts on the SRAK_AA. Assigning i = j either skips PO and AA or moves
                    ' only past PO: PO at 4, AA at 5 and an east vowel at 6 give i = 6, while no
                    ' match gives i = 5.
                    Dim j As Long = i + 1
                    Dim result As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    i = j
                    Return result
                End If
            End If
            i += 1
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Called with i on the SRAK_AA after PO. A following subscript or an east, south or north
    ''' vowel makes the pair a muusikatoan NYO, and a NIKAHIT defers the decision to the character
    ''' after it. With no match, the original script comes back and i is unchanged.
    ''' </summary>
    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            'special case for no
            If i < str.Length - 1 Then

                Dim khmerUniComp1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If khmerUniComp1.type = KhmerScriptSet.WEST_SUBSCRIPT OrElse khmerUniComp1.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    If khmerUniComp1.code = ConsonantSet.NYO Then
                        ' A subscript NYO given as the literal 'J' is consumed together with the
                        ' AA, so i moves by two; any other subscript is left for the next step.
                        If str.Chars(i + 1) = "J"c Then
                            i += 2
                        Else
                            i += 1

                        End If
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    Else
                        i += 1
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    End If

                ElseIf khmerUniComp1.type = KhmerScriptSet.EAST_VOWEL OrElse khmerUniComp1.type = KhmerScriptSet.SOUTH_VOWEL OrElse khmerUniComp1.type = KhmerScriptSet.NORTH_VOWEL Then
                    i += 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                ElseIf khmerUniComp1.code = VariousSignSet.NIKAHIT Then
                    ' catch recursive date 2011
                    Dim j As Long = i + 1
                    ' The recursive call looks past the NIKAHIT, and since j only grows, i becomes
                    ' j - 1 so the NIKAHIT itself is processed next. With AA at 5, NIKAHIT at 6
                    ' and an east vowel at 7, j becomes 7 and i becomes 6.
                    Dim result As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    If i <= j Then
                        i = j - 1
                    Else
                        i = j
                    End If

                    Return result
                End If

            End If
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' BA followed by subscript NYO becomes independent RY with both characters consumed; otherwise
    ''' BA comes back alone. With BA at 1 and subscript NYO at 2 in a three-character string, i
    ''' moves to 3 and toCSS's loop ends.
    ''' </summary>
    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            'special case for BA
            If i < str.Length - 1 Then
                Dim khmerUniComp1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If khmerUniComp1.code = ConsonantSet.NYO AndAlso khmerUniComp1.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                End If
            End If
            i += 1
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' QU followed by the TRIISAP shifter becomes independent QUK with both characters consumed;
    ''' otherwise QU is returned and i moves by one.
    ''' </summary>
    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            ' special case for QU PTK
            If i < str.Length - 1 Then

                Dim khmerUniComp1 As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If khmerUniComp1.code = ConsonantShifterSet.TRIISAP Then

                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)

                End If
            End If
            i += 1
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
