' Holds the Khmer consonant code points as shared integer fields and sorts a code point into a
' shifter group through identifyConsonantGroup. The group constants come from the imported
' KhmerScriptSet. Three consonants fall in the triisap group and nine in the muusikatoan group,
' and every other value yields 0.
Imports KhmerConversion.KhmerScriptSet

Public Class ConsonantSet

    '=========================================
    'NHO is not a consonant with COEARM is a vowel in ISO10646
    'It is a combination of COEUNG KO AND VOWEL- COEARM
    '=========================================
    Public Shared NHO_AC As Integer = &H8249


    '=========================================
    'The consonant are base have a consonant shifters.
    '=========================================
    Public Shared KA As Integer = &H1780
    ''' <summary>
    ''' Codes rise by one per consonant from KA at U+1780 to QA at U+17A2, which gives 35
    ''' consecutive values of the Unicode Khmer block.
    ''' </summary>
    Public Shared KHA As Integer = &H1781
    Public Shared KO As Integer = &H1782
    Public Shared KHO As Integer = &H1783
    Public Shared NGO As Integer = &H1784
    Public Shared CA As Integer = &H1785
    Public Shared CHA As Integer = &H1786
    Public Shared CO As Integer = &H1787
    Public Shared CHO As Integer = &H1788
    Public Shared NYO As Integer = &H1789
    Public Shared DA As Integer = &H178A
    Public Shared TTHA As Integer = &H178B
    Public Shared DO_ As Integer = &H178C
    Public Shared TTHO As Integer = &H178D
    Public Shared NNO As Integer = &H178E
    Public Shared TA As Integer = &H178F
    Public Shared THA As Integer = &H1790
    Public Shared TO_ As Integer = &H1791
    Public Shared THO As Integer = &H1792
    Public Shared NO As Integer = &H1793
    Public Shared BA As Integer = &H1794
    Public Shared PHA As Integer = &H1795
    Public Shared PO As Integer = &H1796
    Public Shared PHO As Integer = &H1797
    Public Shared MO As Integer = &H1798
    Public Shared YO As Integer = &H1799
    Public Shared RO As Integer = &H179A
    Public Shared LO As Integer = &H179B
    Public Shared VO_ As Integer = &H179C
    Public Shared SHA As Integer = &H179D
    Public Shared SSO As Integer = &H179E
    Public Shared SA As Integer = &H179F
    Public Shared HA As Integer = &H17A0
    Public Shared LA As Integer = &H17A1
    Public Shared QA As Integer = &H17A2


    '=========================================
    'Identify Consonant Group
    '=========================================
    Public Shared Function identifyConsonantGroup(ByVal uni As Integer) As Byte

        ' Starts at 0, which is also the result for any code point outside both groups.
        Dim group As Byte = 0

        Try
            ' Select Case compares against the shared fields at run time, so uni = &H1798 (MO)
            ' gives CONSONANT_MUUSIKATOAN, while &H1780 (KA) falls to Case Else and returns 0.
            Select Case uni

                ' Triisap group: SA, HA and QA.
                Case SA
                    group = CONSONANT_TRIISAP

                Case HA
                    group = CONSONANT_TRIISAP

                Case QA
                    group = CONSONANT_TRIISAP

                ' Muusikatoan group: NGO, NYO, NO, BA, MO, YO, RO, LO and VO_.
                Case NGO
                    group = CONSONANT_MUUSIKATOAN

                Case NYO
                    group = CONSONANT_MUUSIKATOAN

                Case NO
                    group = CONSONANT_MUUSIKATOAN

                Case BA
                    group = CONSONANT_MUUSIKATOAN

                Case MO
                    group = CONSONANT_MUUSIKATOAN

                Case YO
                    group = CONSONANT_MUUSIKATOAN

                Case RO
                    group = CONSONANT_MUUSIKATOAN

                Case LO
                    group = CONSONANT_MUUSIKATOAN

                Case VO_
                    group = CONSONANT_MUUSIKATOAN

                Case Else
                    group = 0

            End Select

            Return (group)

        Catch ex As Exception
            ' Rewraps any failure as a plain Exception carrying only its message, so the original
            ' exception type and stack are not passed on.
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
