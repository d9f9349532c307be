''' <summary>
''' Abstract KhmerScript base for dependent vowels. Its constructor passes the code point straight
''' to KhmerScript.
''' </summary>
Public MustInherit Class DependentVowel
    Inherits KhmerScript
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

    End Function
End Class
