''' <summary>
''' Base for each converted element. It stores one code, set by the constructor and exposed through
''' khmerUnicode. Each subclass supplies render, which updates buffers, output and state and returns
''' the next position.
''' </summary>
Public MustInherit Class KhmerScript
    Protected khUnicode As Integer
    Public Property khmerUnicode() As Integer
        Get
            Return khUnicode
        End Get
        Set(ByVal Value As Integer)
            khUnicode = Value
        End Set
    End Property

    Public MustOverride Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

    Public Sub New(ByVal code As Integer)
        khUnicode = code
    End Sub
End Class
