' Converts a string into an ordered Collection of KhmerScript parts, looking each character up
' through an Engine loaded from the given file to get a code and a script type. toCSS walks the
' string with a single index that it passes ByRef into the helpers. Each helper decides how many
' characters it uses and moves that index on, so several characters can merge into one part, such
' as a consonant and subscript becoming an independent vowel, and one character can expand into
' several parts. getKhmerScript then turns the final code and type into the matching KhmerScript
' subclass.
Imports Microsoft.VisualBasic
Imports System
Public Class ApsaraEngine
    ''' <summary>
    ''' Lookup engine used by every method to map a character to its code and type; it is created
    ''' once in the constructor.
    ''' </summary>
    Dim eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            ' Rethrowing as a new Exception keeps only the message, so callers lose the Engine's
            ' exception type and stack trace.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the parts in input order, and an empty string gives an empty Collection. Each pass
    ''' of the loop must move i forward: writeSpecialScript leaves the last step to this loop, while
    ''' every other helper advances i itself.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection

        Dim khmerArray As New Collection
        Dim i As Long = 0

        Try

            Do While (i < str.Length)
                Dim kCode As UnicodeWithType = eng.getUnicode(str(i))
                ' Codes above LOW_BOUND are composite glyphs that expand into several parts.
                ' writeSpecialScript may also take one following shifter, which leaves i on the
                ' last character it used, so one more step is needed here.
                If (kCode.code > KhmerConversion.SpecialScriptSet.LOW_BOUND) Then
                    writeSpecialScript(kCode, str, i, khmerArray)
                    i = i + 1 'jump to next
                ElseIf (kCode.type = KhmerScriptSet.INDEPENDENT_SCRIPT) Then
                    catchIndependentScriptCase(kCode, khmerArray, str, i)
                Else            'consonant, subscript and vowel
                    ' catchSpecialCases may look ahead and substitute a merged code; it returns
                    ' with i already on the next unread character.
                    Dim nukCode As UnicodeWithType = catchSpecialCases(kCode, str, i)
                    Dim kScript As KhmerScript = getKhmerScript(nukCode)
                    ' A type that getKhmerScript does not know comes back as Nothing and is added
                    ' to the collection as it is.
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
            ' Expands one composite code into parts in reading order. For BA_AA the order is BA
            ' with muusikatoan, then a muusikatoan or triisap shifter if the next character is
            ' one, then the AA vowel. For example, at i = 3 with a triisap at 4, i becomes 4 here
            ' and toCSS steps it to 5.
            Select Case (khmerUni.code)
                Case KhmerConversion.SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(KhmerConversion.DependentVowelSignSet.SRAK_I), , , )
                    khmerArray.Add(New VariousSign(KhmerConversion.VariousSignSet.TOANDAKHIAT), , , )
                Case KhmerConversion.SpecialScriptSet.BA_AA
                    khmerArray.Add(New ConsonantMuusikatoan(KhmerConversion.ConsonantSet.BA), , , )
                    ' This bound keeps the lookahead inside the string when the composite is the
                    ' last character.
                    If (i + 1 <= str.Length - 1) Then
                        Dim nukCode As UnicodeWithType = eng.getUnicode(str(i + 1))
                        If (nukCode.code = KhmerConversion.ConsonantShifterSet.MUUSIKATOAN) Or (nukCode.code = KhmerConversion.ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nukCode.code), , , )
                            i = i + 1
                        End If
                    End If

                    ' The vowel is added after the optional shifter, so the order is consonant,
                    ' shifter, vowel.
                    khmerArray.Add(New EastVowel(KhmerConversion.DependentVowelSignSet.SRAK_AA), , , )

                ' Same pattern as BA_AA, ending with the AU vowel instead.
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

                ' Any other composite code stays whole as one SpecialScript part.
                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code), , , )
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles characters typed as independent script. YUUKALEAPINTU is emitted as the
    ''' CAMNU_PII_KUUK sign when it opens the string or follows a character that maps to 32, a space
    ''' or a tab. Otherwise it goes, like every other independent script, through catchSpecialCases,
    ''' which also covers the QU plus triisap merge.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            If (khmerUni.code = KhmerConversion.VariousSignSet.YUUKALEAPINTU) Then
                If (i - 1 >= 0) Then
                    Dim kCode As UnicodeWithType = eng.getUnicode(str(i - 1))
                    ' Both the mapped code and the raw character are tested, so a literal space or
                    ' tab counts whatever the Engine maps it to.
                    If ((kCode.code = 32) Or (str(i - 1) = " ") Or (str(i - 1) = vbTab)) Then 'when " " is followed by "៌" the kCode.code become 32 and if not then it become a big number
                        khmerArray.Add(New VariousSign(KhmerConversion.VariousSignSet.CAMNU_PII_KUUK), , , )
                        ' The sign takes only this one character and skips catchSpecialCases.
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
    ''' Dispatches on the code to the three lookahead handlers. Every path returns with i moved past
    ''' all characters it used, always at least one, which is what keeps toCSS's loop moving.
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
    ''' Picks the KhmerScript subclass by type alone and passes the code through unchanged; an
    ''' unknown type returns Nothing.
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
    ''' Checks the character after PO. A south subscript THO merges with it into the independent
    ''' vowel QAI, and a south subscript NYO merges into LY, each using two characters. A following
    ''' AA vowel is handed to catchSpecialCaseNYO to decide whether PO plus AA becomes NYO.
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
                    ' j starts on the AA and catchSpecialCaseNYO moves it only when it accepts the
                    ' pair. Copying it back otherwise leaves i on the AA, which toCSS then reads
                    ' as a separate vowel. Example: PO, AA, east vowel at 0 to 2 gives j = 2, so
                    ' the NYO part is emitted and the vowel is read next.
                    Dim j As Long = i + 1
                    Dim kCode As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    i = j
                    Return kCode
                Else
                    i = i + 1
                    Return khmerUni
                End If

            Else
                ' A PO in last place cannot combine, so it is used alone.
                i = i + 1
                Return khmerUni

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Called with i on the AA that followed PO. It accepts when the next character is a west or
    ''' south subscript, an east, south or north vowel, or a NIKAHIT followed by one of those. On
    ''' acceptance it returns NYO typed as consonant with muusikatoan. Otherwise, including when the
    ''' AA is last, it returns the PO code and leaves i untouched.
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
                            ' When the subscript character is the literal letter J it is used up
                            ' too; otherwise i stops on the subscript, which is read next.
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
                    ' The vowel is not used here; i stops on it so toCSS emits it after the NYO
                    ' part.
                    i = i + 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                ElseIf (nukCode.code = VariousSignSet.NIKAHIT) Then
                    ' Recurses from the NIKAHIT's position to test the character after it.
                    ' Example: PO, AA, NIKAHIT, vowel at 0 to 3: the inner call moves j from 2 to
                    ' 3 and i becomes 2, so the NIKAHIT and then the vowel are read next. If the
                    ' inner call rejects, j stays 2, i returns to 1 and the PO code comes back.
                    Dim j As Long = i + 1
                    Dim kCode As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
                    If (i <= j) Then
                        i = j - 1   'it will make j jump on nikahit so just one more step need to make it jump on next script
                    Else
                        i = j
                    End If
                    Return kCode

                Else
                    ' Rejected, so i is not moved and the caller's AA stays unread.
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
    ''' BA followed by a south subscript NYO merges into the independent vowel RY and uses both
    ''' characters; otherwise only BA is used.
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
    ''' QU followed by the triisap shifter becomes QUK over two characters; otherwise only QU is
    ''' used.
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
