' Renders special-script codes as fixed character sequences, but only in direct mode; with any
' other state it returns index unchanged and is never buffered.
Imports KhmerConversion.VariousSignSet
Imports KhmerConversion.ConsonantSet
Imports KhmerConversion.DependentVowelSignSet
Imports KhmerConversion.IndependentVowelSet
Imports KhmerConversion.SpecialScriptSet
Public Class SpecialScript
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Try
            If currentState = -1 Then
                ' KHA_NYO_AM writes five characters and GIVE three (QOO1, COEUNG, YO). Any other
                ' code writes nothing yet still advances the index.
                Select Case khmerUnicode
                    Case KHA_NYO_AM
                        output += ChrW(KHA) & ChrW(COEUNG) & ChrW(NYO) & ChrW(DependentVowelSignSet.SRAK_U) & ChrW(VariousSignSet.NIKAHIT)
                    Case GIVE
                        output += ChrW(QOO1) & ChrW(COEUNG) & ChrW(YO)
                    Case ILLEGAL_LYY
                        output += ChrW(IndependentVowelSet.RYY)
                End Select
                Return index + 1
            Else
                Return index
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
