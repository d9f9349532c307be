' Keeps a table from Integer character codes to UnicodeWithType entries on top of DictionaryBase.
' The typed Item, Add, Contains and Remove members forward to the inner dictionary, and the
' overridden hooks check additions, replacements and removals, including those made through the
' untyped IDictionary interface. A key must be a boxed Int32 of at least &H20 and a value must be
' exactly UnicodeWithType. A failing check throws before the table is changed.
Imports System
Imports System.Collections

Public Class FontDictionary
    Inherits System.Collections.DictionaryBase

    ''' <summary>
    ''' Reading a key that is absent does not throw; it returns whatever CType makes of Nothing.
    ''' </summary>
    Default Public Property Item(ByVal key As Integer) As KhmerConversion.UnicodeWithType
        Get
            Return CType(Dictionary.Item(key), UnicodeWithType)
        End Get
        Set(ByVal Value As Khmerconversion.UnicodeWithType)
            Dictionary.Item(key) = Value
        End Set
    End Property

    ReadOnly Property Keys() As ICollection
        Get
            Return (Dictionary.Keys)
        End Get
    End Property

    ReadOnly Property Values() As ICollection
        Get
            Return (Dictionary.Values)
        End Get
    End Property
    Sub Add(ByVal key As Integer, ByVal value As UnicodeWithType)
        Dictionary.Add(key, value)
    End Sub
    Function Contains(ByVal key As Integer) As Boolean
        Return Dictionary.Contains(key)
    End Function
    Sub Remove(ByVal key As Integer)
        Dictionary.Remove(key)
    End Sub

    ''' <summary>
    ''' DictionaryBase has already run OnValidate with the same arguments, so these checks run a
    ''' second time for each Add.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal key As Object, ByVal value As Object)
        If key.GetType() IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        Else
            Select Case key
                ' Keys 0 to &H1F are refused and &H20 itself is accepted; for example 31 throws
                ' and 32 passes.
                Case Is < &H20
                    Throw New ArgumentException("Key must be more than 0020(HEX).", "Lowest Boundery: key")
            End Select
        End If
        ' The match is on the exact type, so an instance of any other type, including a derived
        ' one, is refused.
        If value.GetType IsNot System.Type.GetType("KhmerConversion.UnicodeWithType") Then
            Throw New ArgumentException("Value must be of type UnicodeWithType.", "Value")
        End If
    End Sub
    ''' <summary>
    ''' Only the key is checked on removal; the value being removed is not examined.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal key As Object, ByVal value As Object)
        If key.GetType() IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        Else
            Select Case key
                Case Is < &H20
                    Throw New ArgumentException("Key must be more than 0020(HEX).", "Lowest Boundery: key")
            End Select
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal key As Object, ByVal oldValue As Object, ByVal newValue As Object)
        If key.GetType() IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        Else
            Select Case key
                Case Is < &H20
                    Throw New ArgumentException("Key must be more than 0020(HEX).", "key")
            End Select

        End If
        If newValue.GetType IsNot System.Type.GetType("KhmerConversion.UnicodeWithType") Then
            Throw New ArgumentException("newValue must be of type UnicodeWithType.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' DictionaryBase calls this first for Add, Remove and item assignment, before the matching
    ''' OnInsert, OnRemove or OnSet hook.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal key As Object, ByVal value As Object)
        If key.GetType() IsNot System.Type.GetType("System.Int32") Then
            Throw New ArgumentException("key must be of type integer.", "key")
        Else
            Select Case key
                Case Is < &H20
                    Throw New ArgumentException("Key must be no more than 0020(HEX).", "key")
            End Select

        End If
        If value.GetType IsNot System.Type.GetType("KhmerConversion.UnicodeWithType") Then
            Throw New ArgumentException("newValue must be of type UnicodeWithType.", "newValue")
        End If
    End Sub
End Class
