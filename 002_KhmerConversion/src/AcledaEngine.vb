''' <summary>
''' Turns a string in a font-specific Khmer encoding into a Collection of KhmerScript objects, in
''' string order. toCSS walks the string with a Long index and asks the Engine from the constructor
''' for each character's code and type. Each character then goes to writeSpecialScript, to
''' catchIndependentScriptCase, or through catchSpecialCases and getKhmerScript. The catch*
''' lookahead helpers share that index ByRef: they advance it to peek, step back when no pattern
''' matches, and leave it on the last absorbed character when one does, so toCSS's single increment
''' skips merged characters.
''' </summary>
Public Class AcledaEngine
    'Declare class level variables
    Private eng As Engine
    ''' <summary>
    ''' Any failure while loading is rethrown as a new plain Exception holding only the original
    ''' message, so callers do not see the original exception type.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Try
            eng = New Engine(filename)
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new Collection. Most characters add one object, a NYO_ANG not preceded by BA and
    ''' an OY_ACLEDA each add two, and merged sequences add one object for several characters. An
    ''' empty str gives an empty Collection.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        'Declare locale variable
        Dim theCollection As New Collection
        Dim kScript As KhmerScript
        ' The helpers receive this ByRef and move it onto characters they absorb, so it is
        ' advanced here only once per pass, at the end of the loop.
        Dim i As Long = 0

        Try
            'Start checking each KhmerScript for Cases Scenario
            While i < str.Length
                Dim uni = eng.getUnicode(str.Chars(i))
                ' Codes above LOW_BOUND bypass the generic catchSpecialCases path; NYO_ANG is the
                ' only one of them that can still reach it.
                If uni.code > SpecialScriptSet.LOW_BOUND Then
                    'No specail Case for the SpecialScript
                    'But we take care some extra case here since in ACLEDA font, there are storing some characters as a SpecialScript But in different meaning

                    If uni.code = SpecialScriptSet.NYO_ANG Then
                        'In ACLEADA's font , this character is dependent Vowel, but in Khmer Unicode, it's a ConsonantMuusikatoan
                        Dim preUni As UnicodeWithType = eng.getUnicode(If(i > 0, str.Chars(i - 1), " "c)) 'in case , you need to check previous character for a correct conversion

                        ' After BA, NYO_ANG goes through catchSpecialCases to catchIllegalNYO and
                        ' becomes a NYO ConsonantMuusikatoan, possibly swallowing a following NYO
                        ' subscript. At index 0 a space is looked up as the previous character.
                        If preUni.code = ConsonantSet.BA Then
                            Dim changeUni As UnicodeWithType = catchSpecialCases(uni, str, i)
                            kScript = getKhmerScript(changeUni)
                            theCollection.Add(kScript)
                        Else
                            ' Any other predecessor: the one input character expands to PO then
                            ' srak_a, and i is not moved.
                            theCollection.Add(New Consonant(ConsonantSet.PO))
                            theCollection.Add(New EastVowel(SpecialScriptSet.srak_a))
                        End If
                    Else
                        'Write a Khmer SpecialScript to Collection type
                        writeSpecialScript(uni, theCollection)
                    End If

                Else
                    'Catching special case for every other case have pecial case
                    If uni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                        'In ACLEDA font, one character may display differently in case of Independent Vowel , while in Khmer Unicode, there isn't
                        catchIndependentScriptCase(uni, theCollection, str, i)
                    Else
                        ' Example: BA at 3 with a NYO south subscript at 4 comes back as an RY
                        ' IndependentScript with i left at 4, so the increment below resumes at 5.
                        Dim changeUni As UnicodeWithType = catchSpecialCases(uni, str, i)
                        kScript = getKhmerScript(changeUni)
                        theCollection.Add(kScript)
                    End If

                End If
                i += 1
            End While

            Return theCollection

        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' i is passed ByRef here, so characters absorbed by catchSpecialCases are skipped by the
    ''' loop in toCSS.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            Dim kScript As KhmerScript

            ' YUUKALEAPINTU becomes CAMNU_PII_KUUK at the start of the string or after a space, a
            ' tab or a character whose code is 32, with no lookahead; elsewhere it takes the
            ' generic path.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                If (i - 1) >= 0 Then
                    Dim preUni As UnicodeWithType = eng.getUnicode(str.Chars(i - 1))

                    If (preUni.code = 32) OrElse (str(i - 1) = " ") OrElse (str(i - 1) = ControlChars.Tab) Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        Dim changeUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                        kScript = getKhmerScript(changeUni)
                        khmerArray.Add(kScript)
                    End If
                ElseIf i = 0 Then
                    khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                Else
                    Dim changeUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                    kScript = getKhmerScript(changeUni)
                    khmerArray.Add(kScript)
                End If
            Else
                ' Other independent codes go through catchSpecialCases, where QU followed by
                ' TRIISAP merges into QUK.
                Dim changeUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                kScript = getKhmerScript(changeUni)
                khmerArray.Add(kScript)

            End If
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds objects for a code above LOW_BOUND to the caller's Collection without touching toCSS's
    ''' index, so no neighbours are consumed.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection)
        Try
            Select Case khmerUni.code
                ' OY_ACLEDA is split into two entries: SRAK_OY as an IndependentScript, then a
                ' SUBSCRIPT_YOR east subscript.
                Case SpecialScriptSet.OY_ACLEDA
                    khmerArray.Add(New IndependentScript(DependentVowelSignSet.SRAK_OY))
                    khmerArray.Add(New EastSubscript(EastSubscriptSet.SUBSCRIPT_YOR))
                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code))
            End Select
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Chooses a helper by code alone. Each helper returns a replacement code and type or khmerUni
    ''' itself, and sets i to the last character it used; other codes return unchanged with i
    ''' untouched.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            Select Case khmerUni.code
                Case IndependentVowelSet.QU
                    Return catchQU6055(khmerUni, str, i)
                Case ConsonantSet.BA
                    Return catchBA6036(khmerUni, str, i)
                Case ConsonantSet.PO
                    Return catchPO6038(khmerUni, str, i)
                Case SpecialScriptSet.NYO_ANG
                    Return catchIllegalNYO(khmerUni, str, i)
                Case Else
                    Return khmerUni
            End Select


        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function
    ''' <summary>
    ''' Always yields NYO as a ConsonantMuusikatoan; only i differs. At the end of the string
    ''' nothing is peeked.
    ''' </summary>
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            If i < str.Length - 1 Then
                i += 1
                Dim nxtUni As UnicodeWithType = eng.getUnicode(str.Chars(i))
                ' Tested on the raw char, not the looked-up code; this follower is never consumed.
                If (str.Chars(i) = ChrW(239)) Then
                    i -= 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                Else
                    ' Example: NYO_ANG at 5 and a NYO south subscript at 6 leave i at 6, so toCSS
                    ' resumes at 7; any other follower puts i back to 5.
                    If Not (nxtUni.code = ConsonantSet.NYO And nxtUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                        i -= 1
                    End If

                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                End If

            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If

        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' QU followed directly by TRIISAP becomes QUK with i left on the TRIISAP. Otherwise, or at the
    ''' last position, QU is returned with i on it.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            If i < str.Length - 1 Then
                i += 1
                Dim nxtUni As UnicodeWithType = eng.getUnicode(str.Chars(i))
                If nxtUni.code = ConsonantShifterSet.TRIISAP Then
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i -= 1
                    Return khmerUni
                End If
            Else
                Return khmerUni
            End If
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' A NYO or NHO_AC south subscript after BA gives RY, and ILLEGAL_LYY gives RYY with no type
    ''' check. In these cases the follower is absorbed; otherwise i returns to BA.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                Dim nxtUni As UnicodeWithType = eng.getUnicode(str.Chars(i))
                Select Case nxtUni.code
                    Case ConsonantSet.NYO
                        If nxtUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    Case ConsonantSet.NHO_AC
                        If nxtUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then 'This is kar BAI MUOY, TO_NUM
                            Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    Case SpecialScriptSet.ILLEGAL_LYY
                        Return New UnicodeWithType(IndependentVowelSet.RYY, KhmerScriptSet.INDEPENDENT_SCRIPT) 'This is kar  MUOY_TO to

                    Case Else
                        i -= 1
                        Return khmerUni
                End Select
            Else
                Return khmerUni
            End If
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' One-step patterns after PO: NYO south subscript gives LY, ILLEGAL_LYY gives LYY, THO south
    ''' subscript gives QAI. PO then SRAK_AA may become NYO depending on later characters. On every
    ''' miss, i is wound back to PO by exactly the steps taken.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nxtUni As UnicodeWithType
        Dim nxt2Uni As UnicodeWithType
        Dim lastUni As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                nxtUni = eng.getUnicode(str.Chars(i))

                Select Case nxtUni.code
                    Case ConsonantSet.NYO 'This is for kar MUOY_TO_MUOY
                        If nxtUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then 'PA_CAN_NHO
                            Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    Case SpecialScriptSet.ILLEGAL_LYY 'This is for kar MUOY_TO
                        Return New UnicodeWithType(IndependentVowelSet.LYY, KhmerScriptSet.INDEPENDENT_SCRIPT)

                    Case ConsonantSet.THO
                        If nxtUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    ' With PO at k and SRAK_AA at k+1, the character at k+2 is read, and after
                    ' NIKAHIT one more at k+3. If SRAK_AA is last, i goes back to k.
                    Case DependentVowelSignSet.SRAK_AA
                        If i < str.Length - 1 Then
                            i += 1
                            nxt2Uni = eng.getUnicode(str.Chars(i))
                            Select Case nxt2Uni.code
                                Case VariousSignSet.NIKAHIT 'This is for kra MUOY_KAOM_NHU_AA
                                    If i < str.Length - 1 Then
                                        i += 1
                                        lastUni = eng.getUnicode(str.Chars(i))
                                        ' Only east or south subscripts and east, south or north
                                        ' vowels count; the Case Else below tests the same five
                                        ' types.
                                        If lastUni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse lastUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT _
                                            OrElse lastUni.type = KhmerScriptSet.EAST_VOWEL OrElse lastUni.type = KhmerScriptSet.SOUTH_VOWEL _
                                            OrElse lastUni.type = KhmerScriptSet.NORTH_VOWEL Then
                                            ' Example: PO 10, SRAK_AA 11, NIKAHIT 12, south vowel
                                            ' 13 leaves i at 11, so PO and SRAK_AA become one NYO
                                            ' and toCSS resumes at 12.
                                            i -= 2
                                            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                        Else
                                            i -= 3
                                            Return khmerUni
                                        End If
                                    Else
                                        i -= 2
                                        Return khmerUni
                                    End If

                                Case Else
                                    ' If the third character has one of the five types, the result
                                    ' is NYO with i on SRAK_AA at k+1. The exception is a
                                    ' NYO-coded character other than raw ChrW(216), which stays at
                                    ' k+2 and is absorbed.
                                    If nxt2Uni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse nxt2Uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT _
                                        OrElse nxt2Uni.type = KhmerScriptSet.EAST_VOWEL OrElse nxt2Uni.type = KhmerScriptSet.SOUTH_VOWEL _
                                        OrElse nxt2Uni.type = KhmerScriptSet.NORTH_VOWEL Then
                                        If nxt2Uni.code = ConsonantSet.NYO Then
                                            If str.Chars(i) = ChrW(216) Then i -= 1
                                        Else
                                            i -= 1
                                        End If
                                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                    Else
                                        ' Not a subscript or vowel: i drops from k+2 back to PO at
                                        ' k.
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
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function


    ''' <summary>
    ''' The object class comes from the type, not the code, so NYO from a lookahead helper becomes a
    ''' ConsonantMuusikatoan rather than a Consonant.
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
                Case Else
                    ' Unlisted types yield Nothing, which callers add to the Collection as it is.
                    Return Nothing
            End Select
        Catch excep As Exception
            Throw New Exception(excep.Message)
        End Try

    End Function
End Class
