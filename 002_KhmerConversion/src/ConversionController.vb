' Converts a Khmer sentence typed in one of several legacy font encodings into a Unicode string.
' The constructor builds one engine per legacy font from a .dat table in the application directory
' and loads a Boolean terminator graph. toUnicode chooses an engine from the start of the font
' name, and that engine splits the sentence into a Collection of KhmerScript items.
' reformKhmerSentence then lets each item render itself into a four-slot core buffer and a
' five-slot vowel buffer. Each time a cluster closes, combineBuffers writes it out in order and
' the buffers are cleared before the next item.
Option Strict On

Imports System.IO

Public Class ConversionController
    Private limonEngine As LimonEngine
    Private abcEngine As ABCEngine
    Private khekEngine As KhekEngine
    ''' <summary>
    ''' This is a second ABCEngine built from a different table. toUnicode uses it instead of
    ''' abcEngine when an "AB" font name ends in "A".
    ''' </summary>
    Private abcZSEngine As ABCEngine
    Private fkEngine As FKEngine
    Private battSiemEngine As BattSiemEngine
    Private apsaraengine As ApsaraEngine
    Private teltadorEngine As TELTADOREngine
    Private acledaEngine As AcledaEngine
    Private anlongvillEngine As AnlongvillEngine
    Private ExtractObject As New ExtractData
    ''' <summary>
    ''' The array is declared with upper bounds of 10. initialTerminatorGraph fills columns 0 to 9
    ''' of one row per data line, and every render call receives the whole table.
    ''' </summary>
    Private terminatorGraph(10, 10) As Boolean
    Private limonF, abcF, khekF, graphF, abcZSF, fkFile, BattSiemFile, apsaraFile, teltadorFile As String
    Private acledaF, anlongvillF As String

    ''' <summary>
    ''' Each engine, and then the graph, is built from a fixed file name under the application
    ''' directory. Any failure is rethrown as a plain Exception that carries only the original
    ''' message.
    ''' </summary>
    Public Sub New()
        Try
            'Initialized the InputFile List & temianorGraph
            limonF = My.Application.Info.DirectoryPath + "\limonFile.dat"
            abcF = My.Application.Info.DirectoryPath + "\ABCFile.dat"
            khekF = My.Application.Info.DirectoryPath + "\khekFile.dat"
            graphF = My.Application.Info.DirectoryPath + "\terminatorGraph.dat"
            abcZSF = My.Application.Info.DirectoryPath + "\ABCZSFile.dat"
            fkFile = My.Application.Info.DirectoryPath + "\fkFile.dat"
            BattSiemFile = My.Application.Info.DirectoryPath + "\BattSiemFile.dat"
            apsaraFile = My.Application.Info.DirectoryPath + "\ApsaraFile.dat"
            teltadorFile = My.Application.Info.DirectoryPath + "\TELTADORFile.dat"
            acledaFile = My.Application.Info.DirectoryPath + "\AcledaFile.dat"
            anlongvillFile = My.Application.Info.DirectoryPath + "\AnlongvillKhekFile.dat"
            '******************************************************************************************************************
            limonEngine = New LimonEngine(limonFile)
            khekEngine = New KhekEngine(khekFile)
            abcEngine = New ABCEngine(abcFile)
            abcZSEngine = New ABCEngine(abcZSF)
            fkEngine = New FKEngine(fkFile)
            battSiemEngine = New BattSiemEngine(BattSiemFile)
            apsaraengine = New ApsaraEngine(apsaraFile)
            teltadorEngine = New TELTADOREngine(teltadorFile)
            acledaEngine = New AcledaEngine(acledaFile)
            anlongvillEngine = New AnlongvillEngine(anlongvillFile)

            ' This throws if the graph file lacks the author header line that checkHeader looks
            ' for.
            initialTerminatorGraph(graphF)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Only the first two characters of the font name pick the engine, and the match is
    ''' case-sensitive. "ABC" goes to abcEngine, while an "AB" name ending in "A" goes to
    ''' abcZSEngine. An unknown prefix returns the same input object unconverted. A font name
    ''' shorter than two characters makes Substring throw, and that error is rethrown.
    ''' </summary>
    Public Function toUnicode(ByVal inputString As FormatString) As FormatString
        Try
            Dim fontName As String
            Dim outputKhmerScriptList As Collection
            Dim khmerSentence As String

            fontName = inputString.fontName
            fontName = fontName.Substring(0, 2) 'Taking only the first two characters from the font name
            khmerSentence = inputString.sentence

            Select Case fontName    'Type Conversion Controller to unicode String
                Case "Li" : outputKhmerScriptList = limonEngine.toCSS(khmerSentence)
                Case "AB"
                    If inputString.fontName(inputString.fontName.Length - 1) = "A" Then
                        outputKhmerScriptList = abcZSEngine.toCSS(khmerSentence)
                    Else
                        outputKhmerScriptList = abcEngine.toCSS(khmerSentence)
                    End If
                Case "Kh" : outputKhmerScriptList = khekEngine.toCSS(khmerSentence)
                Case "FK" : outputKhmerScriptList = fkEngine.toCSS(khmerSentence)
                ' "Bh" and "Sh" share battSiemEngine, just as "AP" and "NO" below share
                ' apsaraengine.
                Case "Bh" : outputKhmerScriptList = battSiemEngine.toCSS(khmerSentence)
                Case "Sh" : outputKhmerScriptList = battSiemEngine.toCSS(khmerSentence)
                Case "AP" : outputKhmerScriptList = apsaraengine.toCSS(khmerSentence)
                Case "VO" : outputKhmerScriptList = teltadorEngine.toCSS(khmerSentence)
                Case "NO" : outputKhmerScriptList = apsaraengine.toCSS(khmerSentence)
                Case "Ac" : outputKhmerScriptList = acledaEngine.toCSS(khmerSentence)
                Case "An" : outputKhmerScriptList = anlongvillEngine.toCSS(khmerSentence)
                Case Else : Return inputString
            End Select

            Return reformKhmerSentence(outputKhmerScriptList)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is a state loop over the 1-based Collection. render receives the buffers, output and
    ''' currentState by reference and returns the next index to read. A returned index equal to the
    ''' current one means the item cannot join the open cluster. In that case the cluster is
    ''' flushed, the buffers and the state are reset, and the same item is rendered again against
    ''' empty buffers. For example, if items 1, 2 and 3 return 2, 3 and 3, items 1 and 2 are flushed
    ''' and item 3 is retried. An empty collection gives "".
    ''' </summary>
    Public Function reformKhmerSentence(ByVal khScrArray As Collection) As FormatString
        Dim coreBuffer(ConversionCoreBufferInfo.SIZE - 1) As KhmerScript        'buffer for consonat
        Dim currentState As Integer
        Dim index As Long
        Dim output As String
        Dim nextIndex As Long
        Dim vowelBuffer(ConversionVowelBufferInfo.SIZE - 1) As KhmerScript     'buffer for additional vowels
        output = ""
        currentState = -1
        index = 1
        nextIndex = 1
        Try
            resetBuffers(coreBuffer, vowelBuffer)
            '******************************************************************************************************************
            While index <= khScrArray.Count AndAlso index >= 1
                nextIndex = CType(khScrArray(index), KhmerScript).render(coreBuffer, vowelBuffer, output, currentState, index, Me.terminatorGraph)
                If nextIndex = index Then
                    combineBuffers(coreBuffer, vowelBuffer, output)
                    resetBuffers(coreBuffer, vowelBuffer)
                    nextIndex = index
                    currentState = -1
                Else                                    'normal condition, continue read next KhmerScript and render it into buffer
                    index = nextIndex
                End If
            End While

            ' A state of -1 is the reset value, so the last cluster is written out only when
            ' render has moved the state since the last flush.
            If currentState <> -1 Then
                combineBuffers(coreBuffer, vowelBuffer, output)
                resetBuffers(coreBuffer, vowelBuffer)
            End If
            ' The result is always labelled with the "Khmer Kep" font name, whichever engine
            ' produced it.
            Return New FormatString(output, "Khmer Kep")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When a base consonant is present, the output is the consonant's combineCore text, then any
    ''' joiner text from catchZeroNonJoiner, then the vowel block. Without a base, each subscript is
    ''' written as COEUNG followed by its code point, then the shifter, then the vowels. Both buffer
    ''' arrays are shared with the caller, so the south vowel cleared by combineVowelBloc stays
    ''' cleared until resetBuffers.
    ''' </summary>
    Private Sub combineBuffers(ByVal coreBuffer() As KhmerScript, ByVal vowelBuffer() As KhmerScript, ByRef output As String)
        Dim coreOutput As String = ""
        Dim vowelOutput As String = ""
        Try
            If coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing Then
                ' The CONSONANT slot must hold a Consonant object, or this cast throws
                ' InvalidCastException.
                coreOutput = CType(coreBuffer(ConversionCoreBufferInfo.CONSONANT), Consonant).combineCore(coreBuffer)
                ' The joiner text has to follow the consonant core and precede the vowels, so the
                ' order of these three steps matters.
                coreOutput = coreOutput & catchZeroNonJoiner(coreBuffer, vowelBuffer)
                vowelOutput = combineVowelBloc(coreBuffer, vowelBuffer)
                output = output & coreOutput & vowelOutput
            Else
                Dim otherVowelOutput As String = ""
                '*****************************************************************
                If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing Then
                    output = output & ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                End If
                '*****************************************************************
                If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then
                    output = output & ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                End If
                '*****************************************************************
                If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing Then
                    output = output & ChrW(coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)
                End If
                '*****************************************************************
                otherVowelOutput = combineVowelBloc(coreBuffer, vowelBuffer)
                output = output & otherVowelOutput
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the TRIISAP and MUUSIKATOAN groups produce an object. Group 0, or any other group
    ''' value, gives Nothing.
    ''' </summary>
    Private Function creatConsonant(ByVal code As Integer, ByVal type As Byte) As Consonant
        Try
            If type <> 0 Then
                If type = KhmerScriptSet.CONSONANT_TRIISAP Then
                    Return New ConsonantTriisap(code)
                ElseIf type = KhmerScriptSet.CONSONANT_MUUSIKATOAN Then
                    Return New ConsonantMuusikatoan(code)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only one slot is examined: SUB_SCRIPT2 first, then SUB_SCRIPT1, then CONSONANT. If
    ''' SUB_SCRIPT2 is filled but its group is 0, the result is "" without looking at the lower
    ''' slots. Otherwise the chosen consonant's getZeroNonJoiner decides the text from the vowels
    ''' and the shifter slot.
    ''' </summary>
    Private Function catchZeroNonJoiner(ByVal coreBuffer() As KhmerScript, ByVal vowelBuffer() As KhmerScript) As String
        Dim cons As Consonant = Nothing
        Dim type As Byte = 0
        Try
            If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                If type <> 0 Then
                    cons = creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode, type)
                    Return cons.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                Else
                    Return ""
                End If
            ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                If type <> 0 Then
                    cons = creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode, type)
                    Return cons.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                Else
                    Return ""
                End If
            ElseIf coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
                If type <> 0 Then
                    cons = creatConsonant(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode, type)
                    Return cons.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same slot priority as catchZeroNonJoiner but returns the Consonant object
    ''' itself. catchImplicitConsonantShifter uses that object to obtain a shifter character.
    ''' </summary>
    Private Function chooseConsonant(ByVal coreBuffer() As KhmerScript) As Consonant
        Dim type As Byte = 0
        Try
            If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                If type <> 0 Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode, type)
                Else
                    Return Nothing
                End If
            ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                If type <> 0 Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode, type)
                Else
                    Return Nothing
                End If
            ElseIf coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing Then
                type = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
                If type <> 0 Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode, type)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The implicit shifter is computed first because it can clear SOUTH_VOWEL before any vowel is
    ''' written. With a west vowel, WestVowel.combineWith may return a composed form; an empty
    ''' result falls back to the ordered output of vowelBuffer2output. The various sign goes in
    ''' front of the vowel text when an east vowel exists and after it otherwise, the same rule
    ''' vowelBuffer2output applies.
    ''' </summary>
    Public Function combineVowelBloc(ByVal coreBuffer() As KhmerScript, ByVal vowelBuffer() As KhmerScript) As String
        Dim buffer As String = ""
        Dim implicitShifter As String = ""
        Dim output As String = ""
        Try
            implicitShifter = catchImplicitConsonantShifter(coreBuffer, vowelBuffer)
            output = implicitShifter
            If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) IsNot Nothing Then
                ' The WEST_VOWEL slot must hold a WestVowel object for this cast to succeed.
                buffer = CType(vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL), WestVowel).combineWith(vowelBuffer)
                If buffer <> "" Then
                    If vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) IsNot Nothing Then
                        If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                            buffer = ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) & buffer
                        Else
                            buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)
                        End If
                    End If
                    output = output & buffer        'simply combine and return
                Else
                    buffer = vowelBuffer2output(vowelBuffer)       'if buffer ="" then comebine here
                    output = output + buffer
                End If
            Else                                                                            'if WestVowel is nothing then combine here
                buffer = vowelBuffer2output(vowelBuffer)
                output = output + buffer
            End If
            Return output
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vowels are emitted in the order west, east, south, north, followed by the various sign. For
    ''' example, a west vowel W, a south vowel S and a sign G with no east vowel give W S G. With an
    ''' east vowel E present, the same buffer gives G W E S.
    ''' </summary>
    Private Function vowelBuffer2output(ByVal vowelBuffer() As KhmerScript) As String
        Dim buffer As String = ""
        Try                                                                                          'ordering the dependen vowel
            If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) IsNot Nothing Then                     'firstly west vowel
                buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode)
            End If
            If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then                     'secondly east vowel
                buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode)
            End If
            If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) IsNot Nothing Then                    'threely south vowel
                buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
            End If
            If vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) IsNot Nothing Then                    'finaly noth vowel
                buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode)
            End If
            If vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) IsNot Nothing Then
                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then
                    buffer = buffer & ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)            'add various sign concurrently as it has no east vowell to concatenate with
                Else
                    buffer = ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) & buffer
                End If
            End If
            Return buffer
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A shifter is emitted only when both a north vowel and a south vowel are present and the
    ''' south vowel is SRAK_U. If the north vowel is NIKAHIT, an east SRAK_AA is also required; any
    ''' other north vowel needs nothing more. When a consonant object is found, its getShifter
    ''' character is returned and SOUTH_VOWEL is cleared in the shared array, so SRAK_U is not
    ''' written again.
    ''' </summary>
    Private Function catchImplicitConsonantShifter(ByVal coreBuffer() As KhmerScript, ByRef vowelbuffer() As KhmerScript) As String
        Dim buffer As String = ""
        Dim chosenCons As Consonant = Nothing
        Try
            If vowelbuffer(ConversionVowelBufferInfo.NOTH_VOWEL) IsNot Nothing Then
                If vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) IsNot Nothing Then
                    If vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_U Then
                        If vowelbuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT Then
                            If vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then     'if East Vowell exist in vowelBuffer
                                If vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_AA Then
                                    chosenCons = chooseConsonant(coreBuffer)
                                    If chosenCons Is Nothing Then
                                        buffer = ""
                                    Else
                                        buffer = ChrW(chosenCons.getShifter())
                                        ' Clearing this slot in the caller's array removes SRAK_U
                                        ' from the later vowel output and from any code that reads
                                        ' the buffer before resetBuffers.
                                        vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing        'deactive the South Vowel  1!
                                    End If
                                Else
                                    buffer = ""
                                End If
                            Else            'if EAST vowell not exist in vowelBuffer
                                buffer = ""
                            End If
                        Else
                            chosenCons = chooseConsonant(coreBuffer)
                            If chosenCons Is Nothing Then
                                buffer = ""
                            Else
                                buffer = ChrW(chosenCons.getShifter())
                                ' This does the same as the NIKAHIT branch but for any other north
                                ' vowel: SRAK_U is replaced by the shifter character.
                                vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing        'deactive the South Vowel  2!
                            End If
                        End If
                    Else
                        buffer = ""
                    End If
                Else
                    buffer = ""
                End If
            Else
                buffer = ""
            End If

            Return buffer
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Every slot of both arrays is set to Nothing. The arrays were sized from the same SIZE fields
    ''' in reformKhmerSentence, so an out-of-range index here surfaces as one of the "constant
    ''' conflict" messages.
    ''' </summary>
    Private Sub resetBuffers(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript)
        Dim index As Integer = 0
        Try                                                                                         'set to empty buffer
            For index = 0 To ConversionCoreBufferInfo.SIZE - 1
                coreBuffer(index) = Nothing                                                         'resetting the buffer to empty
            Next
        Catch ex As Exception
            Throw New Exception("CORE:constant conflict error")
        End Try
        index = 0
        Try
            For index = 0 To ConversionVowelBufferInfo.SIZE - 1
                vowelBuffer(index) = Nothing
            Next
        Catch ex As Exception
            Throw New Exception("Vowel:constant conflict error")
        End Try
    End Sub

    ''' <summary>
    ''' Every pass through the outer loop first calls checkHeader, which reopens the file and scans
    ''' it for the author line. Lines that are empty or start with "#" are skipped. Each remaining
    ''' line is trimmed and fills row i, reading the characters at offsets 0, 2, … 18 with CBool.
    ''' For example, "0 1 0 0 0 0 0 0 0 1" sets columns 1 and 9 to True.
    ''' </summary>
    Protected Sub initialTerminatorGraph(ByVal filename As String)
        Dim i, j As Integer
        Dim row As String

        i = 0
        j = 0
        Dim objReader As StreamReader = Nothing
        Try
            objReader = File.OpenText(filename)
            row = ""
            Do
                If checkHeader(filename) Then
                    row = objReader.ReadLine()
                    ' At end of file ReadLine returns Nothing, which VB string comparison treats
                    ' as equal to "". The parse branch is therefore skipped, and Loop Until ends
                    ' on the Nothing row.
                    If row <> "" AndAlso row.Substring(0, 1) <> "#" Then               ''only what is not '#' or ' ' or <empty line> will be taken
                        row = Trim(row)
                        j = 0
                        Do   'i == row number represent current state initialTerminatorGraph[9][9]
                            ' CBool turns "0" into False and other digits into True. A non-numeric
                            ' character throws, and so does a trimmed line shorter than 19
                            ' characters.
                            terminatorGraph(i, j) = CBool(row.Substring(j * 2, 1))
                            j = j + 1
                        Loop Until j > 9
                        i = i + 1
                    End If
                Else
                    Throw New Exception("NOT PLC FILE : The file < " & filename & "> might have been changed. Please check again!!!")
                End If
            Loop Until row Is Nothing
        Catch ex As ArgumentException
            Throw New Exception(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If objReader IsNot Nothing Then objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The author line may appear anywhere in the file, and surrounding spaces are ignored. The
    ''' scan stops at the first match and returns False if end of file comes first.
    ''' </summary>
    Public Function checkHeader(ByVal fileName As String) As Boolean
        Dim row As String = ""
        Try
            Dim objReader As StreamReader = File.OpenText(fileName)
            Do
                row = objReader.ReadLine()
                ' In VB, vbNullString and "" compare equal, so these two tests only exclude empty
                ' rows and the Nothing returned at end of file.
                If row <> vbNullString AndAlso row <> "" AndAlso row.Trim() = "# Author : PAN Localization Cambodia" Then
                    Exit Do
                End If
            Loop Until row Is Nothing
            objReader.Close()
            If row <> vbNullString AndAlso row <> "" AndAlso row.Trim() = "# Author : PAN Localization Cambodia" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' These properties only read and write the path fields. The engines keep whatever tables they
    ''' loaded in the constructor.
    ''' </summary>
    Public Property limonFile() As String
        Get
            Return limonF
        End Get
        Set(ByVal value As String)
            limonF = value
        End Set
    End Property

    Public Property khekFile() As String
        Get
            Return khekF
        End Get
        Set(ByVal value As String)
            khekF = value
        End Set
    End Property

    Public Property abcFile() As String
        Get
            Return abcF
        End Get
        Set(ByVal value As String)
            abcF = value
        End Set
    End Property

    Public Property acledaFile() As String
        Get
            Return acledaF
        End Get
        Set(ByVal value As String)
            acledaF = value
        End Set
    End Property

    Public Property anlongvillFile() As String
        Get
            Return anlongvillF
        End Get
        Set(ByVal value As String)
            anlongvillF = value
        End Set
    End Property
End Class

''' <summary>
''' These are the slot indices into coreBuffer. SIZE is used as SIZE - 1 for the array upper bound,
''' which gives four slots: consonant, two subscripts and a shifter.
''' </summary>
Public Class ConversionCoreBufferInfo
    Public Shared SIZE As Byte = 4
    Public Shared CONSONANT As Byte = 0
    Public Shared SUB_SCRIPT1 As Byte = 1
    Public Shared SUB_SCRIPT2 As Byte = 2
    Public Shared CONSONANT_SHIFTER As Byte = 3
End Class

''' <summary>
''' These are the slot indices into vowelBuffer, one per vowel position plus one for a various sign.
''' SIZE 5 gives five slots through the same SIZE - 1 bound.
''' </summary>
Public Class ConversionVowelBufferInfo
    Public Shared SIZE As Byte = 5
    Public Shared WEST_VOWEL As Byte = 0
    Public Shared EAST_VOWEL As Byte = 1
    Public Shared SOUTH_VOWEL As Byte = 2
    Public Shared NOTH_VOWEL As Byte = 3
    Public Shared VARIOUS_SIGN As Byte = 4
End Class
