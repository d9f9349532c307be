Imports System

' This class convert all Khmer non-Unicode font to Khmer Unicode
Public Class FKEngine
    Private eng As Engine

    ''' <summary>
    ''' The mapping file is loaded once here, and every lookup in toCSS goes through it.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Try
            Me.eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'Convert: plc to utf16
    Public Function toCSS(ByVal str As String) As Collection
        Dim khmerArray As New Collection, i As Long = 0
        Try
            'Loop through each characters in the string
            While i < str.Length
                ' AscW gives the UTF-16 code unit, which is the key into the font map.
                Dim unicode As UnicodeWithType = eng.getUnicode(AscW(str.Chars(i)))
                ' Codes above LOW_BOUND are composite glyphs that writeSpecialScript expands.
                ' ILLEGAL_NYO is kept out of that path so that catchSpecialCases handles it.
                If (unicode.code > SpecialScriptSet.LOW_BOUND) And (unicode.code <> SpecialScriptSet.ILLEGAL_NYO) Then
                    writeSpecialScript(unicode, str, i, khmerArray)
                Else 'convert to Khmer script
                    ' Independent scripts go through a separate path because YUUKALEAPINTU depends
                    ' on the character before it.
                    If (unicode.type = KhmerScriptSet.INDEPENDENT_SCRIPT) Then
                        catchIndependentScriptCase(unicode, khmerArray, str, i)
                    Else
                        Dim uCon As UnicodeWithType = catchSpecialCases(unicode, str, i)
                        Dim script As KhmerScript = getKhmerScript(uCon)
                        ' getKhmerScript gives Nothing for an unknown type, and that Nothing is
                        ' added to the collection as is.
                        khmerArray.Add(script)
                    End If
                End If
                i += 1
            End While
            Return khmerArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    'Write: Special Script to Collection
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            Select Case khmerUni.code
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT)) 'This 2 letters will show like Srak I above Consonant
                Case SpecialScriptSet.SRAK_AM
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))
                Case SpecialScriptSet.MO_MUSIKATOAN 'This is for Consonant MO with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.MO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.NGO_MUSIKATOAN 'This is for Consonant NGO with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.NGO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.NYO_MUSIKATOAN 'This is for Consonant NYO with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.NYO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.YO_MUSIKATOAN 'This is for Consonant YO with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.YO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.RO_MUSIKATOAN 'This is for Consonant RO with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.RO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.BA_MUSIKATOAN 'This is for Consonant BA with ConsonantMuusikatoan
                    khmerArray.Add(New Consonant(ConsonantSet.BA))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))
                Case SpecialScriptSet.SRAK_OM
                    khmerArray.Add(New SouthVowel(DependentVowelSignSet.SRAK_U))
                    khmerArray.Add(New IndependentScript(VariousSignSet.NIKAHIT))
                ' Nothing is added for these codes, so the glyph drops out of the output.
                Case SpecialScriptSet.ILLEGAL_LYY 'This is for Izz in Abc Cheacheak
                    Exit Sub
                Case SpecialScriptSet.ILLEGAL_NYO 'This is for Izz in Abc Cheacheak
                    Exit Sub
                Case Else
                    ' Any other code above LOW_BOUND is kept as a single SpecialScript.
                    Dim sps As New SpecialScript(khmerUni.code)
                    khmerArray.Add(sps)
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'Handle: Independent Script in Convert FK font to Unicode font such as Limon, ABCZS, WinDevKum etc. 
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Dim aCon As KhmerScript
        Try
            Dim script As UnicodeWithType
            'Used in Holman or ABCZS: Make yuu and sra_i together then shift to the left below.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                ' At the start of the string there is no previous character, so the normal mapping
                ' is used.
                If i - 1 >= 0 Then
                    ' getUnicode returns code 32 for unmapped characters, so those count as a
                    ' space, just as a real space or tab does.
                    Dim ubefore As UnicodeWithType = eng.getUnicode(AscW(str.Chars(i - 1)))
                    'If before that character such as KA above Consonant then choose Common Sign+ĐŔ else choose other fonts
                    If ubefore.code = 32 Or str(i - 1) = " "c Or str(i - 1) = ControlChars.Tab Then 'ASCII 32=space, 9=tab
                        'WriteCharsync down level against Consonant position
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        script = catchSpecialCases(khmerUni, str, i)
                        aCon = getKhmerScript(script)
                        khmerArray.Add(aCon)
                    End If
                Else
                    script = catchSpecialCases(khmerUni, str, i)
                    aCon = getKhmerScript(script)
                    khmerArray.Add(aCon)
                End If
            Else
                script = catchSpecialCases(khmerUni, str, i)
                aCon = getKhmerScript(script)
                khmerArray.Add(aCon)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'Catch Special Cases for Non-Unicode FK fonts
    'This is for FK fonts which ascii has more character than in Khmer Unicode. Other scripts are mapping
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Select Case khmerUni.code
                Case IndependentVowelSet.QU 'for Independent vowel QU unicode 6055
                    Return catchQU6055(khmerUni, str, i)
                Case ConsonantSet.BA 'for Consonant BA unicode 6036
                    Return catchBA6036(khmerUni, str, i)
                Case ConsonantSet.PO 'for Consonant PO unicode 6038
                    Return catchPO6038(khmerUni, str, i)
                Case SpecialScriptSet.ILLEGAL_NYO
                    Return catchIllegalNYO(khmerUni, str, i)
                Case Else
                    Exit Select
            End Select
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    'Handle: Catch ILLEGAL_NYO
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim script As UnicodeWithType
        Try
            ' Look-ahead only runs when a next character exists; otherwise i is unchanged.
            If i < str.Length - 1 Then
                i += 1
                script = eng.getUnicode(AscW(str.Chars(i)))
                If str.Chars(i) = ChrW(239) Then
                    i -= 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                ElseIf script.code = ConsonantSet.NYO And script.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                Else
                    i -= 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                End If
            End If
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    'Handle: Catch QU 6055
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
   ByRef i As Long) As UnicodeWithType
        Dim script As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                script = eng.getUnicode(AscW(str.Chars(i)))
                If script.code = ConsonantShifterSet.TRIISAP Then
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i -= 1
                    Return khmerUni
                End If
            End If
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    'Handle: Catch BA 6036
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
    ByRef i As Long) As UnicodeWithType
        Dim script As UnicodeWithType
        Try
            'If possible going one step forward, then we just have to make one exception
            If i < str.Length - 1 Then
                i += 1
                'Determine the next position
                script = eng.getUnicode(AscW(str.Chars(i)))
                'If closed to NYO and its type = 2 (between NYO and YO) it should take 'yorr'
                Select Case script.code
                    Case ConsonantSet.NYO
                        If script.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case Else 'If closed to Sra atveuy then takes the unicode consonant.
                        i -= 1
                        Return khmerUni
                End Select
            End If
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    'Handle: Catch PO 6038
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
   ByRef i As Long) As UnicodeWithType
        Dim script As UnicodeWithType
        Try
            'If possible going one step forward, then we just have to make one exception
            If i < str.Length - 1 Then
                i += 1
                'Determine the next position
                script = eng.getUnicode(AscW(str.Chars(i)))
                'If closed to NYO and its type = 2 (between NYO and YO) it should take 'yorr'
                Select Case script.code
                    Case ConsonantSet.NYO
                        If script.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case SpecialScriptSet.ILLEGAL_LYY
                        Return New UnicodeWithType(IndependentVowelSet.LYY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Case ConsonantSet.THO 'PoTho
                        If script.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If
                    Case DependentVowelSignSet.SRAK_AA
                        ' i is on SRAK_AA. The net change of i on return sets how many characters
                        ' are consumed: ending on PO consumes nothing extra, and ending on SRAK_AA
                        ' consumes it.
                        If i < str.Length - 1 Then
                            'Process: with Akkar kit Or [Akkar + Nikahit]
                            i += 1
                            Dim uni As UnicodeWithType = Me.eng.getUnicode(AscW(str.Chars(i)))
                            Select Case uni.code
                                ' Here PO, SRAK_AA and NIKAHIT have been read, plus one more
                                ' character. i -= 2 ends on SRAK_AA, so PO and SRAK_AA become NYO
                                ' muusikatoan. i -= 3 returns to PO and only PO is returned.
                                Case VariousSignSet.NIKAHIT 'Po Akkar Nikahit Khmu [akkar kit]
                                    If i < str.Length - 1 Then
                                        'just check the next char only
                                        i += 1
                                        Dim uNext As UnicodeWithType = Me.eng.getUnicode(AscW(str.Chars(i)))
                                        If uNext.type = KhmerScriptSet.EAST_SUBSCRIPT Or uNext.type = KhmerScriptSet.SOUTH_SUBSCRIPT Or uNext.type = KhmerScriptSet.EAST_VOWEL Or uNext.type = KhmerScriptSet.SOUTH_VOWEL Or uNext.type = KhmerScriptSet.NORTH_VOWEL Then
                                            i -= 2
                                            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                        Else
                                            i -= 3
                                            Return khmerUni
                                        End If
                                    Else
                                        ' NIKAHIT is the last character, so i goes back to PO and
                                        ' nothing extra is consumed.
                                        i -= 2
                                        Return khmerUni
                                    End If
                                Case Else 'Note: some case such as (Sra-aa Nyo Bontoc), (Sra-aa Nyo Atheat), (Sra-aa Si)
                                    ' When the third character is a subscript or vowel, PO and
                                    ' SRAK_AA become NYO muusikatoan. A third character that is
                                    ' NYO is consumed too, unless it is ChrW(162); that one is
                                    ' left for the next pass, as is any other subscript or vowel.
                                    If uni.type = KhmerScriptSet.EAST_SUBSCRIPT Or uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Or uni.type = KhmerScriptSet.EAST_VOWEL Or uni.type = KhmerScriptSet.SOUTH_VOWEL Or uni.type = KhmerScriptSet.NORTH_VOWEL Then
                                        If uni.code = ConsonantSet.NYO Then
                                            'to overlap the combination at Nyo Mo Cho Tum 
                                            If str.Chars(i) = ChrW(162) Then
                                                i -= 1 'don't decrase prior to the sra-aa
                                            End If
                                        Else
                                            i -= 1
                                        End If
                                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                    Else
                                        ' i goes back to PO and only PO is returned.
                                        i -= 2
                                        Return khmerUni
                                    End If
                            End Select
                        End If
                        ' SRAK_AA is the last character, so i goes back to PO.
                        i -= 1
                        Return khmerUni
                    Case Else 'PoPua
                        i -= 1
                        Return khmerUni
                End Select
            End If
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    'Convert: Index ASCII to Unicode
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
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
