''' <summary>
''' Renders one code as its own character. When currentState is -1, render appends ChrW of the code
''' to output and returns index + 1. In any other state it writes nothing and returns index
''' unchanged.
''' </summary>
Public Class IndependentScript
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub
    Public Overloads Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Try
            If currentState = -1 Then
                output = output & ChrW(khmerUnicode)
                Return index + 1
            Else
                Return index
            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
End Class
