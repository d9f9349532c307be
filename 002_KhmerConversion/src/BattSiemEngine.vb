' Turns a string into an ordered Collection of KhmerScript parts, mapping each character through
' an Engine built from the given file into a code and a script type. The scanning logic matches
' ApsaraEngine. The difference is in which composite codes writeSpecialScript expands and into
' what. toCSS owns one running index, and the helpers receive it ByRef and advance it by however
' many characters they use, merging characters or expanding one into several parts. getKhmerScript
' makes the final part from its type.
Imports Microsoft.VisualBasic
Imports System
Public Class BattSiemEngine
    ''' <summary>
    ''' Shared lookup engine set in the constructor; every conversion step reads characters through
    ''' it.
    ''' </summary>
    Dim eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            ' Only the message survives this rethrow; the original exception type and stack trace
            ' are dropped.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Produces parts in the order read, and an empty string returns an empty Collection. The loop
    ''' ends only because each branch advances i: writeSpecialScript relies on the extra step after
    ''' it, while the other helpers move i themselves.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection

        Dim khmerArray As New Collection
        Dim i As Long = 0

        Try

            Do While (i < str.Length)
                Dim kCode As UnicodeWithType = eng.getUnicode(str(i))
                ' Composite codes above LOW_BOUND expand into several parts and may take one
                ' following shifter. i is left on the last character used, so the loop adds one.
                If (kCode.code > KhmerConversion.SpecialScriptSet.LOW_BOUND) Then
                    writeSpecialScript(kCode, str, i, khmerArray)
                    i = i + 1 'jump to next
                ElseIf (kCode.type = KhmerScriptSet.INDEPENDENT_SCRIPT) Then
                    catchIndependentScriptCase(kCode, khmerArray, str, i)
                Else            'consonant, subscript and vowel
                    ' Returns a possibly merged code with i already past every character that went
                    ' into it.
                    Dim nukCode As UnicodeWithType = catchSpecialCases(kCode, str, i)
                    Dim kScript As KhmerScript = getKhmerScript(nukCode)
                    ' An unrecognised type yields Nothing, which is stored in the collection as it
                    ' is.
                    khmerArray.Add(kScript, , , )
                End If
            Loop
            Return khmerArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
    '
    'Write the special script
    '
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            ' Expands one composite code into its parts. The BA cases share a pattern: BA with
            ' muusikatoan first, then the next character as a shifter if it is muusikatoan or
            ' triisap, then the vowel. Any code without a case here, SRAK_I_TOANDAKHIAT among
            ' them, becomes one SpecialScript.
            Select Case (khmerUni.code)
                Case KhmerConversion.SpecialScriptSet.BA_AA
                    khmerArray.Add(New ConsonantMuusikatoan(KhmerConversion.ConsonantSet.BA), , , )
                    ' Looks ahead only when a next character exists, so a composite in last place
                    ' adds no shifter.
                    If (i + 1 <= str.Length - 1) Then
                        Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                        If (nukCode.code = KhmerConversion.ConsonantShifterSet.MUUSIKATOAN) Or (nukCode.code = KhmerConversion.ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nukCode.code), , , )
                            ' The shifter character is used here; the caller's extra step then
                            ' moves past it. For example, i goes from 7 to 8 here and to 9 in
                            ' toCSS.
                            i = i + 1
                        End If
                    End If

                    khmerArray.Add(New EastVowel(KhmerConversion.DependentVowelSignSet.SRAK_AA), , , )

                ' Same as BA_AA but finishes with the AU vowel.
                Case KhmerConversion.SpecialScriptSet.BA_AU
                    khmerArray.Add(New ConsonantMuusikatoan(KhmerConversion.ConsonantSet.BA), , , )
                    If (i + 1 <= str.Length - 1) Then
                        Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                        If (nukCode.code = KhmerConversion.ConsonantShifterSet.MUUSIKATOAN) Or (nukCode.code = KhmerConversion.ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nukCode.code), , , )
                            i = i + 1
                        End If
                    End If
                    khmerArray.Add(New EastVowel(KhmerConversion.DependentVowelSignSet.SRAK_AU), , , )
                ' Adds a fixed muusikatoan shifter before the AU vowel even when the lookahead has
                ' already added one, so the output can hold two shifters in a row.
                Case KhmerConversion.SpecialScriptSet.BA_MUSIKATOAN_AU
                    khmerArray.Add(New ConsonantMuusikatoan(KhmerConversion.ConsonantSet.BA), , , )
                    If (i + 1 <= str.Length - 1) Then
                        Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                        If (nukCode.code = KhmerConversion.ConsonantShifterSet.MUUSIKATOAN) Or (nukCode.code = KhmerConversion.ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nukCode.code), , , )
                            i = i + 1
                        End If
                    End If
                    khmerArray.Add(New ConsonantShifter(KhmerConversion.ConsonantShifterSet.MUUSIKATOAN), , , )
                    khmerArray.Add(New EastVowel(KhmerConversion.DependentVowelSignSet.SRAK_AU), , , )
                Case KhmerConversion.SpecialScriptSet.RO_KER
                    khmerArray.Add(New Consonant(KhmerConversion.ConsonantSet.RO), , , )
                    khmerArray.Add(New EastSubscript(KhmerConversion.ConsonantSet.DA), , , )
                    khmerArray.Add(New NorthVowel(KhmerConversion.DependentVowelSignSet.SRAK_I), , , )
                    khmerArray.Add(New VariousSign(KhmerConversion.VariousSignSet.TOANDAKHIAT), , , )
                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code), , , )
            End Select


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Independent-script characters come here. YUUKALEAPINTU at the start of the string, or after
    ''' a character mapping to 32, a space or a tab, becomes the CAMNU_PII_KUUK sign. Every other
    ''' case goes through catchSpecialCases and getKhmerScript.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            If (khmerUni.code = KhmerConversion.VariousSignSet.YUUKALEAPINTU) Then
                If (i - 1 >= 0) Then
                    Dim kCode As UnicodeWithType = eng.getUnicode(str(i - 1))
                    ' Testing the raw character as well as its mapped code lets a literal space or
                    ' tab count as a separator.
                    If ((kCode.code = 32) Or (str(i - 1) = " ") Or (str(i - 1) = vbTab)) Then 'when " " is followed by "៌" the kCode.code become 32 and if not then it become a big number
                        khmerArray.Add(New VariousSign(KhmerConversion.VariousSignSet.CAMNU_PII_KUUK), , , )
                        ' Only this one character is used; no lookahead is done for the sign.
                        i = i + 1
                    Else
                        Dim nukCode As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                        Dim kScript As KhmerScript = getKhmerScript(nukCode)
                        khmerArray.Add(kScript, , , )
                    End If
                ElseIf (i = 0) Then 'i is 0
                    khmerArray.Add(New VariousSign(KhmerConversion.VariousSignSet.CAMNU_PII_KUUK), , , )
                    i = i + 1
                Else            'i is less than 0
                    Dim nukCode As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                    Dim kScript As KhmerScript = getKhmerScript(nukCode)
                    khmerArray.Add(kScript, , , )
                End If

            Else
                Dim nukCode As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                Dim kScript As KhmerScript = getKhmerScript(nukCode)
                khmerArray.Add(kScript, , , )

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Sends QU, BA and PO to their lookahead handlers; anything else uses one character unchanged.
    ''' Every path advances i by at least one.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Select Case (khmerUni.code)
                Case KhmerConversion.IndependentVowelSet.QU
                    Return catchSpecialCaseWithQU(khmerUni, str, i)
                Case KhmerConversion.ConsonantSet.BA
                    Return catchSpecialCaseWithBA(khmerUni, str, i)
                Case KhmerConversion.ConsonantSet.PO
                    Return catchSpecialCaseWithPO(khmerUni, str, i)
                Case Else
                    i = i + 1
                    Return khmerUni
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maps the script type to its KhmerScript subclass, keeping the code as given; types not
    ''' listed give Nothing.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Try
            Select Case (kCode.type)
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
                Case KhmerScriptSet.CONSONANT_TRIISAP
                    Return New ConsonantTriisap(kCode.code)
                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    Return New ConsonantMuusikatoan(kCode.code)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inspects the character after PO: a south subscript THO gives QAI and a south subscript NYO
    ''' gives LY, each using two characters. A following AA is passed to catchSpecialCaseNYO, and
    ''' anything else leaves PO alone.
    ''' </summary>
    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then
                Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                If (nukCode.code = ConsonantSet.THO) And (nukCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf (nukCode.code = ConsonantSet.NYO) And (nukCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf (nukCode.code = DependentVowelSignSet.SRAK_AA) Then
                    ' catchSpecialCaseNYO starts with j on the AA and advances it only if it
                    ' accepts. When it rejects, i ends on the AA and toCSS reads it as its own
                    ' vowel next. Example: PO, AA, west subscript at 0 to 2 sets i to 2 and
                    ' returns NYO.
                    Dim j As Long = i + 1
                    Dim kCode As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    i = j
                    Return kCode
                Else
                    i = i + 1
                    Return khmerUni
                End If

            Else
                ' A final PO has nothing to combine with and uses one character.
                i = i + 1
                Return khmerUni

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entered with i on the AA after PO. A following west or south subscript, east, south or north
    ''' vowel, or a NIKAHIT that precedes one of those makes it return NYO typed as consonant with
    ''' muusikatoan. Any other following character, or no following character, returns the PO code
    ''' with i unchanged.
    ''' </summary>
    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then
                Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))

                If (nukCode.type = KhmerScriptSet.WEST_SUBSCRIPT) Or (nukCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    If (nukCode.code = ConsonantSet.NYO) Then
                        'if a square is cut into 6 equal parts. each parts is called a "component". nyo is ឋ component produced. j is another component for a normal consonant.
                        'it produce ៺ before or above the consonant. ( ៺ = j + j squared)
                        If (str((i + 1)) = "J") Then
                            ' A subscript written as the literal letter J is used together with
                            ' the AA; any other subscript is left for the next read.
                            i = i + 2
                        Else
                            i = i + 1
                        End If
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    Else
                        i = i + 1
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    End If

                ElseIf (nukCode.type = KhmerScriptSet.EAST_VOWEL) Or (nukCode.type = KhmerScriptSet.SOUTH_VOWEL) Or (nukCode.type = KhmerScriptSet.NORTH_VOWEL) Then
                    ' i moves onto the vowel, so toCSS emits it right after NYO.
                    i = i + 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                ElseIf (nukCode.code = VariousSignSet.NIKAHIT) Then
                    ' The recursive call tests what follows the NIKAHIT. Example: PO, AA, NIKAHIT,
                    ' south vowel at 0 to 3: j goes from 2 to 3, i becomes 2, and NIKAHIT then the
                    ' vowel are read next. If the inner call rejects, j stays 2, i resets to 1 and
                    ' the PO code is returned.
                    Dim j As Long = i + 1
                    Dim kCode As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    If (i <= j) Then
                        i = j - 1   'it will make j jump on nikahit so just one more step need to make it jump on next script
                    Else
                        i = j
                    End If
                    Return kCode

                Else
                    ' No match: i stays on the AA so the caller emits PO and then the AA
                    ' separately.
                    Return khmerUni

                End If

            Else
                Return khmerUni

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A south subscript NYO after BA merges into RY and uses two characters; any other next
    ''' character, or none, uses BA alone.
    ''' </summary>
    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then
                Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                If (nukCode.code = ConsonantSet.NYO) And (nukCode.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i = i + 1
                    Return khmerUni
                End If

            Else
                i = i + 1
                Return khmerUni

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A triisap shifter after QU merges into QUK over two characters; otherwise QU uses one.
    ''' </summary>
    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then
                Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                If (nukCode.code = ConsonantShifterSet.TRIISAP) Then
                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i = i + 1
                    Return khmerUni
                End If

            Else
                i = i + 1
                Return khmerUni

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
