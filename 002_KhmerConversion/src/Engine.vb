' Loads a character mapping file into dico and answers lookups from it. The constructor first
' calls checkHeader, which must find a fixed author marker line, then reads every other data line
' into dico keyed by the font code. getUnicode turns a code or Char into a UnicodeWithType,
' substituting a space for unmapped codes. Each file is opened twice, once per pass.
Imports System
Imports System.IO

Public Class Engine

    ' To reference PLC dictionary
    Protected dico As FontDictionary

    Public Sub New(ByVal fileName As String)
        Dim line As String = ""
        Dim unicode As Integer = 0, ascii As Integer = 0, [type] As Byte = 0
        Dim objReader As StreamReader = Nothing
        Try
            Me.dico = New FontDictionary
            'Check PLC file
            If checkHeader(fileName) = True Then
                objReader = File.OpenText(fileName)
                line = ""
                Do
                    line = objReader.ReadLine()
                    ' ReadLine gives Nothing at end of file; in VB, Nothing <> "" is False, so
                    ' that value is skipped and the Loop Until then ends.
                    If line <> "" Then
                        ' The '#' test sees the untrimmed line. Any other line must hold hex
                        ' fields at fixed columns: 0-3 font code, 5-8 Unicode code, 10 a one-digit
                        ' type; a shorter line makes Substring throw.
                        If line.Substring(0, 1) <> "#" Then
                            line = Trim(line)
                            ascii = CInt("&H" + line.Substring(0, 4))
                            unicode = CInt("&H" + line.Substring(5, 4))
                            [type] = CByte("&H" + line.Substring(10, 1))
                            Dim utype As UnicodeWithType = New UnicodeWithType(unicode, [type])
                            Me.dico.Add(ascii, utype)
                        End If
                    End If
                Loop Until line Is Nothing
            Else
                Throw New System.Exception("NOT PLC FILE : The file < " + fileName + "> might have been changed. Please check again!!!")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If objReader IsNot Nothing Then objReader.Close()
        End Try
    End Sub

    ' Function: getUnicode
    'Transform ascii code to unicode utf16
    Public Function getUnicode(ByVal index As Integer) As UnicodeWithType
        Try
            ' Codes below 32 pass through as themselves, e.g. 9 gives (9, INDEPENDENT_SCRIPT);
            ' codes from 32 up come from dico, and unmapped ones become (32, INDEPENDENT_SCRIPT).
            If index >= 32 Then
                If Me.dico.Contains(index) Then
                    Return Me.dico(index)
                Else
                    Return New UnicodeWithType(32, KhmerScriptSet.INDEPENDENT_SCRIPT) 'khmerExpo has not this char.
                End If
            Else
                Return New UnicodeWithType(index, KhmerScriptSet.INDEPENDENT_SCRIPT)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ' Function: getUnicode for a font character
    Public Function getUnicode(ByVal ch As Char) As UnicodeWithType
        Return getUnicode(AscW(ch))
    End Function

    ' Function: check whether it is plc file
    Public Function checkHeader(ByVal fileName As String) As Boolean
        Dim txt As String = ""
        Try
            Dim objReader As StreamReader = File.OpenText(fileName)
            ' Reading stops at the first line whose trimmed text is the marker, leaving txt
            ' holding it; reaching end of file leaves txt Nothing, so the result is False, as for
            ' an empty file.
            Do
                txt = objReader.ReadLine()
                If txt <> Nothing AndAlso txt <> "" Then
                    If txt.Trim() = "# Author : TordeTec Cambodia" Then
                        Exit Do
                    End If
                End If
            Loop Until txt Is Nothing
            objReader.Close()
            If txt <> Nothing AndAlso txt <> "" Then
                If txt.Trim() = "# Author : TordeTec Cambodia" Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class 'End Class - Engine
