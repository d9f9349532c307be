''' <summary>
''' Consonant subclass for consonants paired with the muusikatoan shifter sign. getShifter reports
''' that sign's code, and getZeroNonJoiner yields a zero-width non-joiner only when the supplied
''' shifter is that same sign and the upper (NOTH) vowel slot allows it.
''' </summary>
Public Class ConsonantMuusikatoan
    Inherits Consonant


    '=========================================
    'Constructor 
    '=========================================
    Public Sub New(ByVal code As Integer)

        MyBase.New(code)

    End Sub


    '=========================================
    'For Ro
    'For Boo Schana
    '=========================================
    Public Overrides Function getShifter() As Integer
        Return ConsonantShifterSet.MUUSIKATOAN
    End Function


    '=========================================
    'Core render consonant
    'Base Class, Definition factory
    'Render only when currentState is Null
    'Replace in this state
    '=========================================
    Public Overrides Function getZeroNonJoiner(ByVal vowelBuffer() As KhmerScript, ByVal shifter As KhmerScript) As String

        Try
            ' All three conditions must hold: a shifter was supplied, it is the muusikatoan sign
            ' itself, and a vowel sits in the NOTH slot; AndAlso stops early, so a Nothing shifter
            ' is never dereferenced.
            If (shifter IsNot Nothing) AndAlso ((shifter.khmerUnicode = ConsonantShifterSet.MUUSIKATOAN)) _
                AndAlso (vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) IsNot Nothing) Then

                ' With NIKAHIT above, the non-joiner is kept only when SRAK_AA fills the EAST
                ' slot, so a missing or different east vowel gives an empty string.
                If (vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT) Then

                    '===========
                    'case SA NIKAHIT AA BO  
                    '===========
                    If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then

                        If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode <> DependentVowelSignSet.SRAK_AA Then
                            Return ("")
                        End If

                    Else
                        Return ("")
                    End If

                End If

                'Zero Non-Joiner
                Return (ChrW(&H200C))
            Else
                Return ("")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
