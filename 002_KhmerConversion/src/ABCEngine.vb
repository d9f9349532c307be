''' <summary>
''' Converts a string into an ordered Collection of KhmerScript objects, looking up each visited
''' character through the Engine loaded in the constructor. toCSS walks the string with one index
''' that it passes ByRef to the helpers, so each helper decides how many characters its case
''' consumes and must move the index forward. Codes above SpecialScriptSet.LOW_BOUND go to
''' writeSpecialScript and independent scripts go to catchIndependentScriptCase. The rest pass
''' through catchSpecialCases, which merges certain character pairs into one code, before
''' getKhmerScript picks the object class from the type. Each method rethrows failures as a plain
''' Exception carrying only the message.
''' </summary>
Public Class ABCEngine
  ''' <summary>
  ''' Shared lookup that every method uses for each character it reads, including the look-ahead at
  ''' the next character.
  ''' </summary>
  Private eng As Engine

  ''' <summary>
  ''' filename is passed straight to Engine, and any failure while loading surfaces as a plain
  ''' Exception with the same message.
  ''' </summary>
  Public Sub New(filename As String)
    Try
      eng = New Engine(filename)
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' The loop advances i only through the helpers or through the increment after
  ''' writeSpecialScript, and a helper that returned without moving i would repeat the same
  ''' character forever. An empty string gives an empty Collection.
  ''' </summary>
  Public Function toCSS(ByVal str As String) As Collection
    Dim khmerUni As UnicodeWithType
    Dim kScript As KhmerScript
    Dim khmerArray As New Collection
    Dim i As Long
    i = 0

    Try
      While (i < str.Length)
        khmerUni = eng.getUnicode(str(i))
        ' The comparison is strict, so a code equal to LOW_BOUND takes the ordinary path.
        If khmerUni.code > SpecialScriptSet.LOW_BOUND Then
          writeSpecialScript(khmerUni, str, i, khmerArray)
          ' writeSpecialScript moves i only past a shifter it consumed, and this increment moves
          ' past the special character itself, so BA_AA followed by TRIISAP advances i by two in
          ' total.
          i = i + 1
        Else
          If khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
            catchIndependentScriptCase(khmerUni, khmerArray, str, i)
          Else
            Dim ku As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            kScript = getKhmerScript(ku)
            khmerArray.Add(kScript)
          End If
        End If
      End While
      Return khmerArray
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Expands one special code into several objects in display order: a combined code becomes its
  ''' parts, and a code without its own case becomes a single SpecialScript.
  ''' </summary>
  Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
    Dim nextUk As UnicodeWithType
    Try
      Select Case khmerUni.code
        Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
          khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
          khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
        Case SpecialScriptSet.BA_AA
          khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
          ' The look-ahead is guarded so that the last character of str never reads past the end.
          If i + 1 <= str.Length - 1 Then
            nextUk = eng.getUnicode(str(i + 1))
            ' A following MUUSIKATOAN or TRIISAP shifter is emitted between the consonant and the
            ' vowel and consumed here, so toCSS does not process it a second time.
            If nextUk.code = ConsonantShifterSet.MUUSIKATOAN _
                Or nextUk.code = ConsonantShifterSet.TRIISAP Then
              khmerArray.Add(New ConsonantShifter(nextUk.code))
              i = i + 1
            End If
          End If
          ' The vowel is added last whether or not a shifter was found.
          khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
        Case SpecialScriptSet.BA_AU
          khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
          If i + 1 <= str.Length - 1 Then
            nextUk = eng.getUnicode(str(i + 1))
            If nextUk.code = ConsonantShifterSet.MUUSIKATOAN _
                Or nextUk.code = ConsonantShifterSet.TRIISAP Then
              khmerArray.Add(New ConsonantShifter(nextUk.code))
              i = i + 1
            End If

          End If
          khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))
        Case Else
          khmerArray.Add(New SpecialScript(khmerUni.code))
      End Select
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' YUUKALEAPINTU at the start of str, or after a space or tab, becomes a CAMNU_PII_KUUK sign.
  ''' Anywhere else it goes through catchSpecialCases and getKhmerScript, like the other independent
  ''' scripts.
  ''' </summary>
  Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, _
                                                               ByVal str As String, ByRef i As Long)
    Try
      If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
        If (i - 1) >= 0 Then
          Dim ukbefore As UnicodeWithType = eng.getUnicode(str(i - 1))
          ' The space test checks both the mapped code and the raw character, so a space that the
          ' Engine maps to another code still counts, and so does a tab.
          If ukbefore.code = 32 _
              Or str(i - 1) = ChrW(32) _
              Or str(i - 1) = ControlChars.Tab Then
            khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))

            ' i is moved directly here because catchSpecialCases, which normally advances it, is
            ' not called on this path.
            i = i + 1
          Else
            Dim ku As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim ks As KhmerScript = getKhmerScript(ku)
            khmerArray.Add(ks)
          End If
        Else
          If i = 0 Then
            khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
            i = i + 1
          Else
            Dim ku As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim ks As KhmerScript = getKhmerScript(ku)
            khmerArray.Add(ks)
          End If

        End If
      Else 'other independent script else YUUKALEAPINTU
        Dim ku As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
        Dim ks As KhmerScript = getKhmerScript(ku)
        khmerArray.Add(ks)
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Dispatches the three codes that can merge with the following character, and any other code
  ''' consumes exactly one character.
  ''' </summary>
  Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
                                                                   ByRef i As Long) As UnicodeWithType
    Try
      Select Case khmerUni.code
        Case IndependentVowelSet.QU
          Return catchSpecialCaseWithQU(khmerUni, str, i)
        Case ConsonantSet.BA
          Return catchSpecialCaseWithBA(khmerUni, str, i)
        Case ConsonantSet.PO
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
  ''' Chooses the subclass from the type alone and passes the code through. An unrecognised type
  ''' yields Nothing, which the callers add to the Collection without checking.
  ''' </summary>
  Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
    Dim ks As KhmerScript
    Try
      Select Case kCode.type
        Case KhmerScriptSet.CONSONANT
          ks = New Consonant(kCode.code)
        Case KhmerScriptSet.SPECIAL_SCRIPT
          ks = New SpecialScript(kCode.code)
        Case KhmerScriptSet.INDEPENDENT_SCRIPT
          ks = New IndependentScript(kCode.code)
        Case KhmerScriptSet.CONSONANT_SHIFTER
          ks = New ConsonantShifter(kCode.code)
        Case KhmerScriptSet.WEST_SUBSCRIPT
          ks = New WestSubScript(kCode.code)
        Case KhmerScriptSet.EAST_SUBSCRIPT
          ks = New EastSubscript(kCode.code)
        Case KhmerScriptSet.SOUTH_SUBSCRIPT
          ks = New SouthSubscript(kCode.code)
        Case KhmerScriptSet.WEST_VOWEL
          ks = New WestVowel(kCode.code)
        Case KhmerScriptSet.EAST_VOWEL
          ks = New EastVowel(kCode.code)
        Case KhmerScriptSet.SOUTH_VOWEL
          ks = New SouthVowel(kCode.code)
        Case KhmerScriptSet.NORTH_VOWEL
          ks = New NorthVowel(kCode.code)
        Case KhmerScriptSet.VARIOUS_SIGN
          ks = New VariousSign(kCode.code)
        Case KhmerScriptSet.CONSONANT_TRIISAP
          ks = New ConsonantTriisap(kCode.code)
        Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
          ks = New ConsonantMuusikatoan(kCode.code)
        Case Else
          ks = Nothing
      End Select
      Return ks
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Pairs PO with the next character. A THO or NYO south subscript turns the pair into QAI or LY
  ''' and consumes both characters, SRAK_AA hands over to catchSpecialCaseNYO, and otherwise PO
  ''' stands alone.
  ''' </summary>
  Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
                                                                      ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        Dim ukafter As UnicodeWithType = eng.getUnicode(str(i + 1))

        'Because of the problem of Italic Font of Limon S2
        If ukafter.code = ConsonantSet.THO _
        AndAlso ukafter.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
          i = i + 2 'escape a character after quu/qu
          Return New UnicodeWithType(IndependentVowelSet.QAI, _
                                               KhmerScriptSet.INDEPENDENT_SCRIPT)
        ElseIf ukafter.code = ConsonantSet.NYO _
        AndAlso ukafter.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
          i = i + 2 'escape a character after quu/qu
          Return New UnicodeWithType(IndependentVowelSet.LY, _
                                               KhmerScriptSet.INDEPENDENT_SCRIPT)
        ElseIf ukafter.code = DependentVowelSignSet.SRAK_AA Then
          ' j starts at the SRAK_AA character. Example: with PO, SRAK_AA and a subscript NYO
          ' written as "J" at positions 0 to 2, j becomes 3, so i resumes after all three. With
          ' any other character for the subscript, j becomes 2 and that character is read again.
          ' If nothing matches, j stays 1 and SRAK_AA is processed next.
          Dim j As Long = i + 1
          Dim ukCur As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
          i = j
          Return ukCur
        Else
          i = i + 1
          Return khmerUni
        End If
      Else
        i = i + 1 'escape a character after quu/qu
        Return khmerUni
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Looks at the character after index i. A NYO subscript, or an east, south or north vowel,
  ''' yields NYO as CONSONANT_MUUSIKATOAN. Otherwise khmerUni is returned with i unchanged, leaving
  ''' the caller to advance.
  ''' </summary>
  Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
                                                                ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        Dim ukAfter As UnicodeWithType = eng.getUnicode(str(i + 1))
        If ukAfter.type = KhmerScriptSet.WEST_SUBSCRIPT _
              Or ukAfter.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
          If ukAfter.code = ConsonantSet.NYO Then
            'Check if the word needs J to replace NYO
            If str(i + 1) = "J"c Then
              i = i + 2 'escape a character after Nyo
            Else
              i = i + 1 'escape a character after Nyo
            End If
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
          Else
            i = i + 1 'escape a character after Nyo
            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
          End If

        ElseIf ukAfter.type = KhmerScriptSet.EAST_VOWEL _
            Or ukAfter.type = KhmerScriptSet.SOUTH_VOWEL _
            Or ukAfter.type = KhmerScriptSet.NORTH_VOWEL Then
          i = i + 1 'escape a character after Nyo
          Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

        ElseIf ukAfter.code = VariousSignSet.NIKAHIT Then
          ' The search continues from the NIKAHIT position, looking at the character beyond it.
          Dim j As Long = i + 1 'get index of script after Nyo
          Dim ukCur As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)
          ' Example: PO at 0, SRAK_AA at 1, NIKAHIT at 2 and a vowel at 3. Here i is 1, and the
          ' recursion moves j from 2 to 3. i becomes 2, so toCSS resumes at the NIKAHIT after
          ' emitting NYO.
          If i <= j Then
            i = j - 1
          Else
            i = j 'assign back the index of script after Nyo
          End If

          Return ukCur
        Else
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
  ''' BA followed by a NYO south subscript becomes RY and consumes both characters. In every other
  ''' case BA consumes only itself.
  ''' </summary>
  Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
                                                                      ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        Dim ukafter As UnicodeWithType = eng.getUnicode(str(i + 1))

        'Because of the problem of Italic Font of Limon S2
        If ukafter.code = ConsonantSet.NYO _
        AndAlso ukafter.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
          i = i + 2 'escape a character after Nyo
          Return New UnicodeWithType(IndependentVowelSet.RY, _
                                               KhmerScriptSet.INDEPENDENT_SCRIPT)
        Else
          i = i + 1 'escape a character after Nyo
          Return khmerUni
        End If
      Else
        i = i + 1 'escape a character after Nyo
        Return khmerUni
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' QU followed by the TRIISAP shifter becomes QUK and consumes both characters, and otherwise QU
  ''' consumes only itself.
  ''' </summary>
  Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, _
                                                                     ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        Dim ukafter As UnicodeWithType = eng.getUnicode(str(i + 1))

        'Because of the problem of Italic Font of Limon S2
        If ukafter.code = ConsonantShifterSet.TRIISAP Then
          i = i + 2 'escape a character after quu/qu
          Return New UnicodeWithType(IndependentVowelSet.QUK, _
                                               KhmerScriptSet.INDEPENDENT_SCRIPT)
        Else
          i = i + 1 'escape a character after quu/qu
          Return khmerUni
        End If
      Else
        i = i + 1 'escape a character after quu/qu
        Return khmerUni
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
End Class
