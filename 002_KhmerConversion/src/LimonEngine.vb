' Turns an input string into a Collection of KhmerScript objects, one character at a time, using
' an Engine built from a file to map each character to a code and a type byte. Codes above
' LOW_BOUND go to writeSpecialScript, independent-script codes go through
' catchIndependentScriptCase, and everything else goes through catchSpecialCases and then
' getKhmerScript, which picks the concrete class from the type. The loop index i is passed ByRef
' to the catch helpers. They may read ahead and leave i on the last character they merged, so the
' loop's own increment steps past the whole run. When a look-ahead does not match, they move i
' back to where they found it.
Imports KhmerConversion.KhmerScriptSet
Imports KhmerConversion.SpecialScriptSet
Imports KhmerConversion.IndependentVowelSet
Imports KhmerConversion.ConsonantSet
Imports KhmerConversion.VariousSignSet
Imports KhmerConversion.DependentVowelSignSet
Imports KhmerConversion.ConsonantShifterSet

Public Class LimonEngine
  Dim eng As Engine
  ''' <summary>
  ''' Any failure while building the Engine is rethrown as a new Exception that keeps only the
  ''' original message, and the other methods here wrap their bodies the same way.
  ''' </summary>
  Public Sub New(ByVal filename As String)
    Try
      eng = New Engine(filename)
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Entries come out in input order. One entry can stand for several input characters, and
  ''' SRAK_I_TOANDAKHIAT adds two entries. For a type getKhmerScript does not know, Nothing is
  ''' added. Example: for QU followed by TRIISAP, catchQU6055 moves i from 0 to 1 and returns QUK,
  ''' so one IndependentScript is added and i then becomes 2.
  ''' </summary>
  Public Function toCSS(ByVal str As String) As Collection
    Dim khmerArray As New Collection
    Dim i As Long = 0
    Try
      While i < str.Length
        Dim khmerUni As UnicodeWithType = eng.getUnicode(str(i))
        ' The test is strictly greater, so a code equal to LOW_BOUND falls through to the type
        ' checks below.
        If khmerUni.code > LOW_BOUND Then
          writeSpecialScript(khmerUni, khmerArray)
        Else
          If khmerUni.type = INDEPENDENT_SCRIPT Then
            catchIndependentScriptCase(khmerUni, khmerArray, str, i)
          Else
            Dim khmerNormalUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim khmerScript As KhmerScript = getKhmerScript(khmerNormalUni)
            khmerArray.Add(khmerScript)
          End If
        End If
        i += 1
      End While
      Return khmerArray
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' i is ByRef here, so characters merged by catchSpecialCases are skipped by the main loop.
  ''' </summary>
  Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
    Try
      ' YUUKALEAPINTU at the start of the string, or right after a space or tab, is written as the
      ' CAMNU_PII_KUUK sign; anywhere else it takes the same path as other characters.
      If khmerUni.code = YUUKALEAPINTU Then
        If i - 1 >= 0 Then
          Dim prevUnicode As UnicodeWithType = eng.getUnicode(str(i - 1))
          If prevUnicode.code = AscW(" ") OrElse str(i - 1) = " " OrElse str(i - 1) = vbTab Then
            khmerArray.Add(New VariousSign(CAMNU_PII_KUUK))
          Else
            
            Dim khmerNormalUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim khmerScript As KhmerScript = getKhmerScript(khmerNormalUni)
            khmerArray.Add(khmerScript)
          End If
        Else
          If i = 0 Then
            khmerArray.Add(New VariousSign(CAMNU_PII_KUUK))
          Else
            Dim khmerNormalUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
            Dim khmerScript As KhmerScript = getKhmerScript(khmerNormalUni)
            khmerArray.Add(khmerScript)
          End If
        End If
      Else
        Dim khmerNormalUni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
        Dim khmerScript As KhmerScript = getKhmerScript(khmerNormalUni)
        khmerArray.Add(khmerScript)
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub
  Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection)
    Try
      ' SRAK_I_TOANDAKHIAT is split into two entries, the north vowel SRAK_I first and then the
      ' TOANDAKHIAT sign. Every other code is kept whole as a SpecialScript, whose render writes
      ' text only for some codes.
      Select Case khmerUni.code
        Case SRAK_I_TOANDAKHIAT
          khmerArray.Add(New NorthVowel(SRAK_I))
          khmerArray.Add(New VariousSign(TOANDAKHIAT))
        Case Else
          khmerArray.Add(New SpecialScript(khmerUni.code))
      End Select
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Sub
  Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
    Try
      ' Only QU, BA and PO start a look-ahead; any other code is returned as it is and i is left
      ' untouched.
      Select Case khmerUni.code
        Case QU
          Return catchQU6055(khmerUni, str, i)
        Case BA
          Return catchBA6036(khmerUni, str, i)
        Case PO
          Return catchPO6038(khmerUni, str, i)
        Case Else
          Return khmerUni
      End Select
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' On a merge, i is left on the consumed TRIISAP; otherwise it is moved back to the QU. At the
  ''' last character there is nothing to read, so the code is returned unchanged.
  ''' </summary>
  Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        i += 1
        Dim nextUni As UnicodeWithType = eng.getUnicode(str(i))
        If nextUni.code = TRIISAP Then
          Return New UnicodeWithType(QUK, INDEPENDENT_SCRIPT)
        Else
          i -= 1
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
  ''' BA followed by NYO in subscript form becomes RY, and BA followed by ILLEGAL_LYY of any type
  ''' becomes RYY, with i left on the second character. Any other follower, including NYO of another
  ''' type, moves i back.
  ''' </summary>
  Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        i += 1
        Dim nextUni As UnicodeWithType = eng.getUnicode(str(i))
        Select Case nextUni.code
          Case NYO
            If nextUni.type = SOUTH_SUBSCRIPT Then
              Return New UnicodeWithType(RY, INDEPENDENT_SCRIPT)
            Else
              i -= 1
              Return khmerUni
            End If
          Case ILLEGAL_LYY
            Return New UnicodeWithType(RYY, INDEPENDENT_SCRIPT)
          Case Else
            i -= 1
            Return khmerUni
        End Select
      Else
        Return khmerUni
      End If
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' PO merges with a following subscript NYO into LY, with ILLEGAL_LYY into LYY, and with a
  ''' subscript THO into QAI. A following SRAK_AA starts a longer look-ahead.
  ''' </summary>
  Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
    Try
      If i < str.Length - 1 Then
        i += 1
        Dim nextUni As UnicodeWithType = eng.getUnicode(str(i))
        Select Case nextUni.code
          Case NYO
            If nextUni.type = SOUTH_SUBSCRIPT Then
              Return New UnicodeWithType(LY, INDEPENDENT_SCRIPT)
            Else
              i -= 1
              Return khmerUni
            End If
          Case ILLEGAL_LYY
            Return New UnicodeWithType(LYY, INDEPENDENT_SCRIPT)
          Case THO
            If nextUni.type = SOUTH_SUBSCRIPT Then
              Return New UnicodeWithType(QAI, INDEPENDENT_SCRIPT)
            Else
              i -= 1
              Return khmerUni
            End If
          ' With s as the PO index, i is now s+1. The result is NYO as a muusikatoan consonant
          ' when the third character is a subscript or vowel, or when it is NIKAHIT followed by
          ' such a character. Every other path returns PO with i back at s. Example: PO, SRAK_AA,
          ' NIKAHIT, east vowel leaves i at s+1, so PO and SRAK_AA become one entry and the loop
          ' next reads NIKAHIT.
          Case SRAK_AA
            If i < str.Length - 1 Then
              i += 1
              Dim thirdUni As UnicodeWithType = eng.getUnicode(str(i))
              Select Case thirdUni.code
                Case NIKAHIT
                  If i < str.Length - 1 Then
                    i += 1
                    Dim fourthUni As UnicodeWithType = eng.getUnicode(str(i))
                    If fourthUni.type = EAST_SUBSCRIPT OrElse fourthUni.type = SOUTH_SUBSCRIPT OrElse fourthUni.type = EAST_VOWEL OrElse fourthUni.type = SOUTH_VOWEL OrElse fourthUni.type = NORTH_VOWEL Then
                      ' This leaves i on SRAK_AA, so NIKAHIT and the fourth character are read
                      ' again by the main loop.
                      i -= 2
                      Return New UnicodeWithType(NYO, CONSONANT_MUUSIKATOAN)
                    Else
                      i -= 3
                      Return khmerUni
                    End If
                  Else
                    i -= 2
                    Return khmerUni
                  End If
                Case Else
                  If thirdUni.type = EAST_SUBSCRIPT OrElse thirdUni.type = SOUTH_SUBSCRIPT OrElse thirdUni.type = EAST_VOWEL OrElse thirdUni.type = SOUTH_VOWEL OrElse thirdUni.type = NORTH_VOWEL Then
                    ' A NYO third character is consumed too, with i staying at s+2, unless its raw
                    ' character is 216. In that case i returns to s+1, as for other third
                    ' characters.
                    If thirdUni.code = NYO Then
                      If str(i) = ChrW(216) Then
                        i -= 1
                      End If
                    Else
                      i -= 1
                    End If
                    Return New UnicodeWithType(NYO, CONSONANT_MUUSIKATOAN)
                  Else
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
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Maps the type byte to the matching KhmerScript subclass and passes the code through; an
  ''' unknown type yields Nothing.
  ''' </summary>
  Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
    Try
      Select Case kCode.type
        Case KhmerScriptSet.CONSONANT
          Return New Consonant(kCode.code)
        Case SPECIAL_SCRIPT
          Return New SpecialScript(kCode.code)
        Case INDEPENDENT_SCRIPT
          Return New IndependentScript(kCode.code)
        Case CONSONANT_SHIFTER
          Return New ConsonantShifter(kCode.code)
        Case WEST_SUBSCRIPT
          Return New WestSubScript(kCode.code)
        Case EAST_SUBSCRIPT
          Return New EastSubscript(kCode.code)
        Case SOUTH_SUBSCRIPT
          Return New SouthSubscript(kCode.code)
        Case WEST_VOWEL
          Return New WestVowel(kCode.code)
        Case EAST_VOWEL
          Return New EastVowel(kCode.code)
        Case SOUTH_VOWEL
          Return New SouthVowel(kCode.code)
        Case NORTH_VOWEL
          Return New NorthVowel(kCode.code)
        Case VARIOUS_SIGN
          Return New VariousSign(kCode.code)
        Case CONSONANT_MUUSIKATOAN
          Return New ConsonantMuusikatoan(kCode.code)
        Case CONSONANT_TRIISAP
          Return New ConsonantTriisap(kCode.code)
        Case Else
          Return Nothing
      End Select
    Catch ex As Exception
      Throw New Exception(ex.Message)
    End Try
  End Function

End Class
