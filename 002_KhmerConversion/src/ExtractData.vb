Imports System
Imports System.IO

''' <summary>
''' The constructor does all the work, so creating an instance is what places the data files beside
''' the program. The fields are used only inside the constructor. Each writer is closed right after
''' its single write, and a field stays Nothing when its file already existed.
''' </summary>
Public Class ExtractData
    Private ABCFile As StreamWriter
    Private ABCZSFile As StreamWriter
    Private AcledaFile As StreamWriter
    Private AnlongvillKhekFile As StreamWriter
    Private ApsaraFile As StreamWriter
    Private BattSiemFile As StreamWriter
    Private FKFile As StreamWriter
    Private khekFile As StreamWriter
    Private limonFile As StreamWriter
    Private terminatorGraph As StreamWriter
    Private TELTADORFile As StreamWriter

    ''' <summary>
    ''' Copies each bundled data file beside the program only when it is absent. An existing file is
    ''' never overwritten, even if its content differs from the resource.
    ''' </summary>
    Public Sub New()
        ' Every check and write runs in sequence inside this one Try. Each path is the program
        ' directory plus a backslash and a fixed name: a directory D gives D\ABCFile.dat.
        Try
            'dictionary file check
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\ABCFile.dat")) Then
                ' Creating the writer creates the file on disk. If the directory cannot be
                ' written, the exception jumps to the Catch and no later block runs.
                ABCFile = New StreamWriter(My.Application.Info.DirectoryPath + "\ABCFile.dat")
                ' StreamWriter with only a path writes UTF-8 without a byte order mark.
                ABCFile.Write(My.Resources.DataFiles.ABCFile)
                ' Close flushes the buffered resource text to the file and releases it. Without
                ' this call the file could be left empty or partly written.
                ABCFile.Close()
            End If
            ' This block and each later one repeat the same pattern, each with its own file name
            ' and resource. The checks do not depend on each other, so a single deleted file is
            ' restored while the others are left as they are.
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\ABCZSFile.dat")) Then
                ABCZSFile = New StreamWriter(My.Application.Info.DirectoryPath + "\ABCZSFile.dat")
                ABCZSFile.Write(My.Resources.DataFiles.ABCZSFile)
                ABCZSFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\AcledaFile.dat")) Then
                AcledaFile = New StreamWriter(My.Application.Info.DirectoryPath + "\AcledaFile.dat")
                AcledaFile.Write(My.Resources.DataFiles.AcledaFile)
                AcledaFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\AnlongvillKhekFile.dat")) Then
                AnlongvillKhekFile = New StreamWriter(My.Application.Info.DirectoryPath + "\AnlongvillKhekFile.dat")
                AnlongvillKhekFile.Write(My.Resources.DataFiles.AnlongvillKhekFile)
                AnlongvillKhekFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\ApsaraFile.dat")) Then
                ApsaraFile = New StreamWriter(My.Application.Info.DirectoryPath + "\ApsaraFile.dat")
                ApsaraFile.Write(My.Resources.DataFiles.ApsaraFile)
                ApsaraFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\BattSiemFile.dat")) Then
                BattSiemFile = New StreamWriter(My.Application.Info.DirectoryPath + "\BattSiemFile.dat")
                BattSiemFile.Write(My.Resources.DataFiles.BattSiemFile)
                BattSiemFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\FKFile.dat")) Then
                FKFile = New StreamWriter(My.Application.Info.DirectoryPath + "\FKFile.dat")
                FKFile.Write(My.Resources.DataFiles.FKFile)
                FKFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\khekFile.dat")) Then
                khekFile = New StreamWriter(My.Application.Info.DirectoryPath + "\khekFile.dat")
                khekFile.Write(My.Resources.DataFiles.khekFile)
                khekFile.Close()
            End If
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\limonFile.dat")) Then
                limonFile = New StreamWriter(My.Application.Info.DirectoryPath + "\limonFile.dat")
                limonFile.Write(My.Resources.DataFiles.limonFile)
                limonFile.Close()
            End If
            ' Written under the same absent-only rule as the font mapping files.
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\terminatorGraph.dat")) Then
                ' The resource property, the field and the file name all share one name here, as
                ' they do in every block.
                terminatorGraph = New StreamWriter(My.Application.Info.DirectoryPath + "\terminatorGraph.dat")
                terminatorGraph.Write(My.Resources.DataFiles.terminatorGraph)
                terminatorGraph.Close()
            End If
            ' This is the last block. Once it finishes, every file in the list exists beside the
            ' program, unless an exception stopped the sequence earlier.
            If Not (File.Exists(My.Application.Info.DirectoryPath + "\TELTADORFile.dat")) Then
                TELTADORFile = New StreamWriter(My.Application.Info.DirectoryPath + "\TELTADORFile.dat")
                TELTADORFile.Write(My.Resources.DataFiles.TELTADORFile)
                TELTADORFile.Close()
            End If
        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown. Files after the failing one are
            ' not written, and the caller gets no exception.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class 'End Class - ExtractData
