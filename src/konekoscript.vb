''' <summary>
''' Reads a line-based script from disk, turns each line into a command object, and later runs those
''' commands against the shared book list settings and the catalog form. Analyze must run before
''' Exec: it reads the file, splits it into lines, and has a commandFactory parse each line into a
''' name and comma-separated parameters. The resulting commands are collected in a root
''' Command_block stored as _commandmain. Exec runs that block in order and uses three nested
''' exception types to end, restart, or end the application from inside any command. The settings
''' objects, the form and the logger are copied into the factory and into every command, so all
''' commands act on the same state.
''' </summary>
Public Class konekoscript
    ''' <summary>
    ''' Settings holding the book list (Booklists) that most commands read, reorder or change. It is
    ''' handed to every command built by Analyze.
    ''' </summary>
    Private _aokset As aokoneko_settings
    Private _profset As profile_settings
    ''' <summary>
    ''' Filled from the Form passed to the constructor. Commands use it to select, open and refresh
    ''' the catalog display.
    ''' </summary>
    Private _frmCatalog As frmCatalog
    ''' <summary>
    ''' Created with the instance and shared by reference with the factory and every command, so all
    ''' script output goes to one log file.
    ''' </summary>
    Private _log As New MiniLogger
    ''' <summary>
    ''' Set only when a Command_endapplication is reached during Exec. It is cleared again at the
    ''' start of each Exec.
    ''' </summary>
    Private _indicateEndApplication As Boolean

    ''' <summary>
    ''' Holds the path of the last script that Analyze parsed without error. It is cleared at the
    ''' start of every Analyze.
    ''' </summary>
    Private _scriptFileName As String
    ''' <summary>
    ''' Root command block from the last successful Analyze. It stays Nothing until one succeeds,
    ''' and Exec checks for that.
    ''' </summary>
    Private _commandmain As abstractCommand


    Public ReadOnly Property Log() As MiniLogger
        Get
            Return _log
        End Get
    End Property
    ''' <summary>
    ''' Lets the caller learn after Exec whether the script asked for the application to end. The
    ''' caller reacts to it, since Exec only records the request.
    ''' </summary>
    Public ReadOnly Property IndicateEndApplication() As Boolean
        Get
            Return _indicateEndApplication
        End Get
    End Property


    ''' <summary>
    ''' Stores the shared objects and points the logger at a file chosen by the active profile, so
    ''' each profile writes its own log.
    ''' </summary>
    Public Sub New(ByRef aokset As aokoneko_settings, ByRef profset As profile_settings, ByRef frmCatalogObj As System.Windows.Forms.Form)
        _aokset = aokset
        _profset = profset
        ' The parameter is typed as Form but the field is frmCatalog, so the object is converted
        ' on assignment. A Form of any other type fails here.
        _frmCatalog = frmCatalogObj

        ' For active profile 2, the log is konekoscript_2_log.txt in an aozorakoneko folder under
        ' the user's Personal folder. Command_konekoscriptfile and Command_deleteallbook look for
        ' this same name pattern.
        _log.LogFileName = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & (String.Format("\aozorakoneko\konekoscript_{0}_log.txt", profset.prof.nActiveProfile))
        ' The leading line break sets each session's header apart from earlier text in the same
        ' log file.
        _log.Write(String.Format(vbCrLf & "--- aozorakoneko {0}.{1} konekoscript ---", appver_major, appver_minor))
    End Sub
    ''' <summary>
    ''' Parses the script into a command tree and returns False on any problem. The cause is written
    ''' to the log and not thrown to the caller.
    ''' </summary>
    Public Function Analyze(ByVal scriptFileName As String) As Boolean
        Dim chkseq As Boolean = True
        Dim unidentified As String = ""

        ' Root block for the whole script. The shared objects are set on it first because
        ' BuildCommandList copies them from the block into the factory, and from there into each
        ' command.
        Dim commandBlock As New Command_block

        commandBlock.Aokset = _aokset
        commandBlock.Profset = _profset
        commandBlock.FrmCatalogObj = _frmCatalog
        commandBlock.Log = _log

        ' Cleared first so a failed parse leaves no file name recorded, even though an earlier
        ' command tree may still be kept.
        _scriptFileName = ""
        ' Start and end lines give each analysis pass a time-stamped frame in the log.
        _log.Write(String.Format("# AnalyzeStart: {0}", Now.ToString("yyyy/MM/dd HH:mm:ss")))
        _log.Write(String.Format("  FileName: {0}", scriptFileName))

        Try
            ' A missing file is turned into an ApplicationException so it reaches the same logging
            ' path as every other failure below.
            If System.IO.File.Exists(scriptFileName) = False Then
                Throw New ApplicationException("指定されたファイルが存在しません： " & vbCrLf & "「" & scriptFileName & "」")
            End If

            Dim fileinfo As New System.IO.FileInfo(scriptFileName)

            ' Files up to 65535 bytes are read and a 65536-byte file is rejected, so the whole
            ' script can be read into one string.
            If 65535 < fileinfo.Length Then
                Throw New ApplicationException("指定されたファイルは64KBを超えているため読み込めません：" & vbCrLf & "「" & scriptFileName & "」")
            End If
            _log.Write(String.Format("  FileInfo: size {0} bytes  lastwrite {1}", fileinfo.Length.ToString("#,##0"), fileinfo.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss")))

            ' Code page 932 is the Windows Japanese encoding, so scripts must be saved in it or
            ' non-ASCII text will be misread.
            Using sr As New System.IO.StreamReader(scriptFileName, System.Text.Encoding.GetEncoding(932))
                unidentified = sr.ReadToEnd
            End Using

            ' Any line that fails to parse throws out of BuildCommandList. In that case no partial
            ' list is kept, because the block is never stored.
            commandBlock.CommandList.AddRange(commandBlock.BuildCommandList(unidentified))

            ' _commandmain is replaced only after the whole script parsed. After a failed Analyze,
            ' Exec still runs the previously parsed script.
            If _commandmain IsNot Nothing Then
                _commandmain = Nothing
            End If
            _commandmain = commandBlock

            ' Recorded only on success, together with the new command tree.
            _scriptFileName = scriptFileName
        Catch ex As ApplicationException
            _log.Write(String.Format("! Error: {0}", ex.Message))
            chkseq = False
        Catch ex As Exception
            _log.Write(String.Format("! Error: {0}", ex.Message))
            chkseq = False
        End Try
        _log.Write(String.Format("# AnalyzeEnd: {0}", Now.ToString("yyyy/MM/dd HH:mm:ss")))

        Return chkseq
    End Function

    ''' <summary>
    ''' Runs the parsed script once and returns False if any command reported failure or threw. The
    ''' control exceptions are handled here and are not treated as errors.
    ''' </summary>
    Public Function Exec() As Boolean
        Dim chkseq As Boolean = True
        ' Reset on each run so an earlier end-application request does not carry over.
        _indicateEndApplication = False

        _log.Write(String.Format("# ExecStart: {0}", Now.ToString("yyyy/MM/dd HH:mm:ss")))

' RestartException jumps back here and runs the same parsed list again from its first command. The
' file is not read again, and each restartscript that is reached starts another full pass.
Restart:

        Try
            ' Nothing here means Analyze has never succeeded on this instance.
            If _commandmain IsNot Nothing Then
                ' A False result means at least one command failed. Command_block keeps running
                ' the commands after a failure, so they have all been attempted.
                If _commandmain.Execute() = False Then
                    _log.Write("! Error: scriptの実行中に1つ以上のエラーが発生しました")
                    chkseq = False
                End If
            Else
                _log.Write("! Error: 実行可能なscriptObjectが存在しません")
                chkseq = False
            End If
        Catch ex As ExitException
            _log.Write("  End: ")
        Catch ex As RestartException
            _log.Write("  Restart: ")
            GoTo Restart
        Catch ex As EndApplicationException
            _indicateEndApplication = True
            _log.Write("  EndApplication: ")
        Catch ex As Exception
            chkseq = False
            _log.Write(String.Format("! Error: {0}", ex.Message))
        End Try

        ' A blank line follows so that separate runs are visually apart in the log.
        _log.Write(String.Format("# ExecEnd: {0}", Now.ToString("yyyy/MM/dd HH:mm:ss")) & vbCrLf)

        Return chkseq
    End Function


    ''' <summary>
    ''' Carries no data. Its type alone tells Exec to stop the script quietly.
    ''' </summary>
    Public Class ExitException
        Inherits Exception
    End Class
    ''' <summary>
    ''' Carries no data. Its type alone tells Exec to run the script again from its first command.
    ''' </summary>
    Public Class RestartException
        Inherits Exception
    End Class
    ''' <summary>
    ''' Carries no data. Its type alone makes Exec set IndicateEndApplication.
    ''' </summary>
    Public Class EndApplicationException
        Inherits Exception
    End Class

    ''' <summary>
    ''' Base for every script command. It holds the shared objects and the raw line, and it provides
    ''' the line-splitting and list-building helpers. Command_block and Command_question use these
    ''' helpers to build nested lists.
    ''' </summary>
    Private MustInherit Class abstractCommand
        ''' <summary>
        ''' Raw source line the command was built from, set by GetCommandObject after construction.
        ''' </summary>
        Protected _unidentified As String
        Protected _log As MiniLogger
        Protected _aokset As aokoneko_settings
        Protected _profset As profile_settings
        Protected _frmCatalog As frmCatalog

        Public Property Unidentified() As String
            Get
                Return _unidentified
            End Get
            Set(ByVal value As String)
                _unidentified = value
            End Set
        End Property
        Public Property Log() As MiniLogger
            Get
                Return _log
            End Get
            Set(ByVal value As MiniLogger)
                _log = value
            End Set
        End Property
        Public Property Aokset() As aokoneko_settings
            Get
                Return _aokset
            End Get
            Set(ByVal value As aokoneko_settings)
                _aokset = value
            End Set
        End Property
        Public Property Profset() As profile_settings
            Get
                Return _profset
            End Get
            Set(ByVal value As profile_settings)
                _profset = value
            End Set
        End Property
        Public Property FrmCatalogObj() As System.Windows.Forms.Form
            Get
                Return _frmCatalog
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
                _frmCatalog = value
            End Set
        End Property
        ''' <summary>
        ''' Splits the text into lines and asks a fresh factory for one command per line, in source
        ''' order. The factory throws on the first bad line, so the whole call fails.
        ''' </summary>
        Public Function BuildCommandList(ByVal unidentified As String) As List(Of abstractCommand)
            Dim unidentifiedList As List(Of String) = GetSplitedUnidentifiedList(unidentified)
            Dim commandList As New List(Of abstractCommand)
            Dim aCommandFactory As New commandFactory

            Dim aCommand As abstractCommand

            ' The factory passes these on to each command it builds. They must be set on this
            ' instance before calling, or the commands get Nothing.
            aCommandFactory.Aokset = _aokset
            aCommandFactory.Profset = _profset
            aCommandFactory.FrmCatalogObj = _frmCatalog
            aCommandFactory.Log = _log

            ' Blank lines and lines starting with # still become Command_comment entries, so the
            ' list can be longer than the number of real statements.
            For Each uid As String In unidentifiedList
                aCommand = aCommandFactory.GetCommandObject(uid)

                ' GetCommandObject either returns a command or throws, so this check only guards
                ' the list against Nothing.
                If aCommand IsNot Nothing Then
                    commandList.Add(aCommand)
                End If
            Next

            Return commandList
        End Function
        ''' <summary>
        ''' Each command returns False to report a non-fatal failure, or throws to stop the script
        ''' or change its flow.
        ''' </summary>
        Public MustOverride Function Execute() As Boolean

        ''' <summary>
        ''' Chooses a single line-break style for the whole text and splits on it.
        ''' </summary>
        Public Function GetSplitedUnidentifiedList(ByVal unidentified As String) As List(Of String)
            Dim lis As New List(Of String)
            Dim sp As String = vbCrLf
            ' CRLF is checked first because it contains both CR and LF. Splitting on CR alone
            ' would leave a stray LF at the start of each line.
            If -1 <> unidentified.IndexOf(vbCrLf) Then
                sp = vbCrLf
            ElseIf -1 <> unidentified.IndexOf(vbCr) Then
                sp = vbCr
            ElseIf -1 <> unidentified.IndexOf(vbLf) Then
                sp = vbLf
            End If
            Dim uid As String
            ' With CRLF text like "a<CRLF><CRLF>b", Split gives "a", "", "b". The empty entry
            ' becomes a comment command, and text with no break at all gives one entry. If the
            ' file mixes styles, lines using the other style stay inside one entry.
            ' extractParameters later strips those breaks, so those lines run together.
            For Each uid In Split(unidentified, sp)
                lis.Add(uid)
            Next

            Return lis
        End Function
    End Class
    ''' <summary>
    ''' Turns one raw script line into a configured command object. Unknown commands and wrong
    ''' parameter counts are thrown as ApplicationException.
    ''' </summary>
    Private Class commandFactory
        Private _log As MiniLogger
        Private _aokset As aokoneko_settings
        Private _profset As profile_settings
        Private _frmCatalog As frmCatalog
        Public Property Log() As MiniLogger
            Get
                Return _log
            End Get
            Set(ByVal value As MiniLogger)
                _log = value
            End Set
        End Property
        Public Property Aokset() As aokoneko_settings
            Get
                Return _aokset
            End Get
            Set(ByVal value As aokoneko_settings)
                _aokset = value
            End Set
        End Property
        Public Property Profset() As profile_settings
            Get
                Return _profset
            End Get
            Set(ByVal value As profile_settings)
                _profset = value
            End Set
        End Property
        Public Property FrmCatalogObj() As System.Windows.Forms.Form
            Get
                Return _frmCatalog
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
                _frmCatalog = value
            End Set
        End Property
        ''' <summary>
        ''' Parses the line, picks a builder by command name, then gives the command the shared
        ''' objects and the raw line.
        ''' </summary>
        Public Function GetCommandObject(ByVal unidentified As String) As abstractCommand
            Dim aCommand As abstractCommand = Nothing
            Dim commandName As String = ""
            Dim paramList As List(Of String) = Nothing

            ' Returns the parameters and writes the command name back through the ByRef argument.
            paramList = extractParameters(unidentified, commandName)

            ' Matching ignores case, and the trim set holds both an ASCII space and a full-width
            ' ideographic space. "RUN" and "run" therefore both reach the same case.
            commandName = commandName.ToLower.Trim(" 　".ToCharArray())
            ' Removes tabs and any line breaks left in the name, so a tab between the name and its
            ' parameters stays in the name and no case matches it.
            commandName = commandName.Replace(vbTab, "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")

            ' The CMD_ constants are compared with the lowered name, so they have to be written in
            ' lower case to match.
            Select Case commandName
                Case CMD_RUN
                    aCommand = getCommand_run(paramList, unidentified)
                Case CMD_RUNSYNC
                    aCommand = getCommand_runsync(paramList, unidentified)
                Case CMD_REMOVEBOOK
                    aCommand = getCommand_removebook(paramList, unidentified)
                Case CMD_REMOVEBOOKAT
                    aCommand = getCommand_removebookat(paramList, unidentified)
                Case CMD_REMOVEALLBOOK
                    aCommand = getCommand_removeallbook(paramList, unidentified)
                Case CMD_REMOVENOFILEBOOK
                    aCommand = getCommand_removenofilebook(paramList, unidentified)
                Case CMD_DELETEBOOK
                    aCommand = getCommand_deletebook(paramList, unidentified)
                Case CMD_DELETEBOOKAT
                    aCommand = getCommand_deletebookat(paramList, unidentified)
                Case CMD_DELETEALLBOOK
                    aCommand = getCommand_deleteallbook(paramList, unidentified)
                Case CMD_ADDBOOKFILE
                    aCommand = getCommand_addbookfile(paramList, unidentified)
                Case CMD_ADDBOOKSUBFOLDER
                    aCommand = getCommand_addbooksubfolder(paramList, unidentified)
                Case CMD_ADDNEWBOOKFILE
                    aCommand = getCommand_addnewbookfile(paramList, unidentified)
                Case CMD_ADDNEWBOOKSUBFOLDER
                    aCommand = getCommand_addnewbooksubfolder(paramList, unidentified)
                Case CMD_SORTBOOK
                    aCommand = getCommand_sortbook(paramList, unidentified)
                Case CMD_KONEKOSCRIPTFILE
                    aCommand = getCommand_konekoscriptfile(paramList, unidentified)
                Case CMD_OPENBOOK
                    aCommand = getCommand_openbook(paramList, unidentified)
                Case CMD_OPENBOOKAT
                    aCommand = getCommand_openbookat(paramList, unidentified)
                Case CMD_RESETBOOKMARK
                    aCommand = getCommand_resetbookmark(paramList, unidentified)
                Case CMD_RESETBOOKMARKAT
                    aCommand = getCommand_resetbookmarkat(paramList, unidentified)
                Case CMD_RESETALLBOOKMARK
                    aCommand = getCommand_resetallbookmark(paramList, unidentified)
                Case CMD_SELECTBOOK
                    aCommand = getCommand_selectbook(paramList, unidentified)
                Case CMD_SELECTBOOKAT
                    aCommand = getCommand_selectbookat(paramList, unidentified)
                Case CMD_MESSAGE
                    aCommand = getCommand_message(paramList, unidentified)
                Case CMD_QUESTION
                    aCommand = getCommand_question(paramList, unidentified)
                Case CMD_STATUS
                    aCommand = getCommand_status(paramList, unidentified)
                Case CMD_STATUSOFF
                    aCommand = getCommand_statusoff(paramList, unidentified)
                Case CMD_ENDSCRIPT
                    aCommand = getCommand_endscript(paramList, unidentified)
                Case CMD_RESTARTSCRIPT
                    aCommand = getCommand_restartscript(paramList, unidentified)
                Case CMD_DRAWSCREEN
                    aCommand = getCommand_drawscreen(paramList, unidentified)
                Case CMD_ENDAPPLICATION
                    aCommand = getCommand_endapplication(paramList, unidentified)
                ' extractParameters returns "#" for any line starting with #, so the whole line is
                ' ignored.
                Case "#"
                    aCommand = getCommand_comment()
                ' An empty name comes from a blank or whitespace-only line. It becomes a no-op, so
                ' blank lines are allowed in scripts.
                Case ""
                    aCommand = getCommand_comment()
                ' ThrowSyntaxError always throws, so the assignments below never run with aCommand
                ' still Nothing.
                Case Else
                    ThrowSyntaxError(unidentified)
            End Select

            ' Done here for every command type, so the builders below only need to set their own
            ' parameters.
            aCommand.Aokset = _aokset
            aCommand.Profset = _profset
            aCommand.FrmCatalogObj = _frmCatalog
            aCommand.Log = _log
            aCommand.Unidentified = unidentified

            Return aCommand
        End Function

        ''' <summary>
        ''' Scans the line one character at a time. It splits at commas that are outside quotes,
        ''' apostrophes and braces, and it drops the quote characters themselves. Example: run "C:\a
        ''' b.exe", "x,y" gives name run and parameters C:\a b.exe and x,y.
        ''' </summary>
        Private Function extractParameters(ByVal unidentified As String, ByRef commandName As String) As List(Of String)
            Dim paramList As New List(Of String)
            Dim isquote As Boolean = False
            Dim isapostrophe As Boolean = False
            Dim bracketnumber As Integer = 0

            Dim paramText As New System.Text.StringBuilder

            ' Trims ASCII and full-width spaces so that indentation does not affect the name or
            ' the # check.
            unidentified = unidentified.Trim(" 　".ToCharArray())
            unidentified = unidentified.Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")

            ' Comment lines get no parameters, so nothing after the # is parsed.
            If unidentified.StartsWith("#") Then
                commandName = "#"
                Return paramList
            End If

            Dim i As Integer
            ' The name ends at the first ASCII or full-width space. After the trim above, i is
            ' either -1 (no space) or a position past the first character.
            i = unidentified.IndexOfAny(" 　".ToCharArray())
            ' Only i = -1 takes the else branch in practice: a line with no space is a bare
            ' command name with an empty parameter list, like endscript.
            If (0 < i) And (i < unidentified.Length) Then
                commandName = unidentified.Substring(0, i)
            Else
                commandName = unidentified
                Return paramList
            End If

            ' Steps past the single separator. Any further spaces are appended and later trimmed
            ' from the first parameter.
            i += 1
            isquote = False
            isapostrophe = False
            bracketnumber = 0
            paramText.Length = 0
            ' i is also moved forward inside the body to skip the second character of a doubled
            ' quote, so one loop step can consume two characters.
            For i = i To unidentified.Length - 1
                ' The depth is raised before the checks below, so an opening brace is itself
                ' copied as plain text.
                If unidentified.Chars(i) = "{" Then
                    bracketnumber += 1
                End If

                ' Quote, apostrophe and comma handling apply only at depth 0. Inside braces every
                ' character, commas included, goes into the current parameter, so "{a,b}" stays
                ' whole for Command_question.
                If 0 = bracketnumber Then
                    ' The opening quote is not copied, so "abc" becomes abc.
                    If (Not isquote) And unidentified.Chars(i) = """" Then
                        isquote = True
                    ElseIf isquote And unidentified.Chars(i) = """" Then
                        If (i + 1) >= unidentified.Length Then
                            isquote = False
                        ElseIf unidentified.Chars(i + 1) = """" Then
                            paramText.Append(unidentified.Chars(i))
                            i += 1
                        Else
                            isquote = False
                        End If
                    ElseIf (Not isapostrophe) And unidentified.Chars(i) = "'" Then
                        isapostrophe = True
                    ElseIf isapostrophe And unidentified.Chars(i) = "'" Then
                        If (i + 1) >= unidentified.Length Then
                            isapostrophe = False
                        ElseIf unidentified.Chars(i + 1) = "'" Then
                            paramText.Append(unidentified.Chars(i))
                            i += 1
                        Else
                            isapostrophe = False
                        End If
                    ElseIf (unidentified.Chars(i) = ",") And (Not isquote) And (Not isapostrophe) Then
                        paramList.Add(paramText.ToString.Trim(" 　".ToCharArray()))
                        paramText.Length = 0
                    Else
                        paramText.Append(unidentified.Chars(i))
                    End If
                Else
                    paramText.Append(unidentified.Chars(i))
                End If
                ' Lowered after copying, so the closing brace stays in the text. Nested braces
                ' such as "{a{b}}" keep the count above 0 until the outer one closes.
                If unidentified.Chars(i) = "}" Then
                    bracketnumber -= 1
                End If
            Next

            ' A trailing empty parameter is dropped. "run x," gives one parameter, while "run x, "
            ' gives two because the space after the comma was copied before trimming.
            If 0 < paramText.Length Then
                paramList.Add(paramText.ToString.Trim(" 　".ToCharArray()))
            End If

            Return paramList
        End Function

        ''' <summary>
        ''' Always throws. It is used for command names that match no case.
        ''' </summary>
        Private Sub ThrowSyntaxError(ByVal unidentified As String)
            Throw New ApplicationException("指定されたコマンドを解析できません： " & vbCrLf & "「" & unidentified & "」")
        End Sub
        ''' <summary>
        ''' Always throws.
        ''' </summary>
        Private Sub ThrowTypeError(ByVal unidentified As String)
            Throw New ApplicationException("引数の型が一致しません： " & vbCrLf & "「" & unidentified & "」")
        End Sub
        ''' <summary>
        ''' For a 2-parameter command, the message states the name and the number 2 along with the
        ''' raw line.
        ''' </summary>
        Private Sub ThrowParameterError(ByVal commandName As String, ByVal requiredParams As Integer, ByVal unidentified As String)
            Throw New ApplicationException(commandName & " 文には" & requiredParams & "つの引数が必要です： " & vbCrLf & "「" & unidentified & "」")
        End Sub

        ''' <summary>
        ''' Needs exactly two parameters, the program path and its argument string. To pass no
        ''' arguments write run x.exe, "" with a space after the comma; without the space the empty
        ''' second parameter is dropped and the count check fails.
        ''' </summary>
        Private Function getCommand_run(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_run = Nothing

            If paramList.Count = 2 Then
                aCommand = New Command_run
                aCommand.ExecPathName = paramList(0)
                aCommand.Param = paramList(1)
            Else
                ThrowParameterError(CMD_RUN, 2, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_runsync(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_runsync = Nothing

            If paramList.Count = 2 Then
                aCommand = New Command_runsync
                aCommand.ExecPathName = paramList(0)
                aCommand.Param = paramList(1)
            Else
                ThrowParameterError(CMD_RUNSYNC, 2, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_removebook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_removebook = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_removebook
                aCommand.FilePathName = paramList(0)
            Else
                ThrowParameterError(CMD_REMOVEBOOK, 1, unidentified)
            End If

            Return aCommand
        End Function
        ''' <summary>
        ''' Integer.Parse throws a FormatException on text such as "abc". Analyze's general catch
        ''' logs it, so the script is rejected at parse time and not at run time.
        ''' </summary>
        Private Function getCommand_removebookat(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_removebookat = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_removebookat
                aCommand.ItemAt = Integer.Parse(paramList(0))
            Else
                ThrowParameterError(CMD_REMOVEBOOKAT, 1, unidentified)
            End If

            Return aCommand
        End Function
        ''' <summary>
        ''' Commands without parameters reject any extra text after the name, since that text would
        ''' yield at least one parameter.
        ''' </summary>
        Private Function getCommand_removeallbook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_removeallbook = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_removeallbook
            Else
                ThrowParameterError(CMD_REMOVEALLBOOK, 0, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_removenofilebook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_removenofilebook = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_removenofilebook
            Else
                ThrowParameterError(CMD_REMOVENOFILEBOOK, 0, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_deletebook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_deletebook = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_deletebook
                aCommand.FilePathName = paramList(0)
            Else
                ThrowParameterError(CMD_DELETEBOOK, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_deletebookat(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_deletebookat = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_deletebookat
                aCommand.ItemAt = Integer.Parse(paramList(0))
            Else
                ThrowParameterError(CMD_DELETEBOOKAT, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_deleteallbook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_deleteallbook = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_deleteallbook
            Else
                ThrowParameterError(CMD_DELETEALLBOOK, 0, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_addbookfile(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_addbookfile = Nothing

            If paramList.Count = 2 Then
                aCommand = New Command_addbookfile
                aCommand.FilePathName = paramList(0)
                aCommand.NameFlag = paramList(1)
            Else
                ThrowParameterError(CMD_ADDBOOKFILE, 2, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_addbooksubfolder(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_addbooksubfolder = Nothing

            If paramList.Count = 3 Then
                aCommand = New Command_addbooksubfolder
                aCommand.FolderPath = paramList(0)
                aCommand.FileSelector = paramList(1)
                aCommand.NameFlag = paramList(2)
            Else
                ThrowParameterError(CMD_ADDBOOKSUBFOLDER, 3, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_addnewbookfile(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_addnewbookfile = Nothing

            If paramList.Count = 2 Then
                aCommand = New Command_addnewbookfile
                aCommand.FilePathName = paramList(0)
                aCommand.NameFlag = paramList(1)
            Else
                ThrowParameterError(CMD_ADDNEWBOOKFILE, 2, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_addnewbooksubfolder(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_addnewbooksubfolder = Nothing

            If paramList.Count = 3 Then
                aCommand = New Command_addnewbooksubfolder
                aCommand.FolderPath = paramList(0)
                aCommand.FileSelector = paramList(1)
                aCommand.NameFlag = paramList(2)
            Else
                ThrowParameterError(CMD_ADDNEWBOOKSUBFOLDER, 3, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_sortbook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_sortbook = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_sortbook
                aCommand.SortFlag = paramList(0)
            Else
                ThrowParameterError(CMD_SORTBOOK, 1, unidentified)
            End If

            Return aCommand
        End Function

        ''' <summary>
        ''' The flag is only stored here; Execute checks whether it is move_top or move_bottom.
        ''' </summary>
        Private Function getCommand_konekoscriptfile(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_konekoscriptfile = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_konekoscriptfile
                aCommand.MoveFlag = paramList(0)
            Else
                ThrowParameterError(CMD_KONEKOSCRIPTFILE, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_openbook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_openbook = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_openbook
                aCommand.FilePathName = paramList(0)
            Else
                ThrowParameterError(CMD_OPENBOOK, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_openbookat(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_openbookat = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_openbookat
                aCommand.ItemAt = Integer.Parse(paramList(0))
            Else
                ThrowParameterError(CMD_OPENBOOKAT, 1, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_resetbookmark(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_resetbookmark = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_resetbookmark
                aCommand.FilePathName = paramList(0)
            Else
                ThrowParameterError(CMD_RESETBOOKMARK, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_resetbookmarkat(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_resetbookmarkat = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_resetbookmarkat
                aCommand.ItemAt = Integer.Parse(paramList(0))
            Else
                ThrowParameterError(CMD_RESETBOOKMARKAT, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_resetallbookmark(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_resetallbookmark = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_resetallbookmark
            Else
                ThrowParameterError(CMD_RESETALLBOOKMARK, 0, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_selectbook(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_selectbook = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_selectbook
                aCommand.FilePathName = paramList(0)
            Else
                ThrowParameterError(CMD_SELECTBOOK, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_selectbookat(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_selectbookat = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_selectbookat
                aCommand.ItemAt = Integer.Parse(paramList(0))
            Else
                ThrowParameterError(CMD_SELECTBOOKAT, 1, unidentified)
            End If

            Return aCommand
        End Function

        ''' <summary>
        ''' Parameters keep their text after quote removal, so quote a message that contains commas.
        ''' </summary>
        Private Function getCommand_message(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_message = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_message
                aCommand.Message = paramList(0)
            Else
                ThrowParameterError(CMD_MESSAGE, 1, unidentified)
            End If

            Return aCommand
        End Function
        ''' <summary>
        ''' Needs the message and two brace-wrapped statements. Each brace text is built into its
        ''' own Command_block with the same shared objects.
        ''' </summary>
        Private Function getCommand_question(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_question = Nothing

            If paramList.Count = 3 Then
                aCommand = New Command_question

                ' Set here, before the normal assignment in GetCommandObject, because
                ' BuildCommandList below reads these fields from aCommand to set up its factory.
                aCommand.Aokset = _aokset
                aCommand.Profset = _profset
                aCommand.FrmCatalogObj = _frmCatalog
                aCommand.Log = _log

                aCommand.Message = paramList(0)
                ' The nested blocks get the shared objects as well. They are Command_block
                ' instances and receive no other setup.
                aCommand.YesBlock.Aokset = _aokset
                aCommand.YesBlock.Profset = _profset
                aCommand.YesBlock.FrmCatalogObj = _frmCatalog
                aCommand.YesBlock.Log = _log
                ' Trim removes every brace character at both ends, so "{message hi}" becomes
                ' message hi. The line breaks were already stripped from the line, so each block
                ' holds exactly one command.
                aCommand.YesBlock.CommandList.AddRange(aCommand.BuildCommandList(paramList(1).Trim("{}".ToCharArray())))
                aCommand.NoBlock.Aokset = _aokset
                aCommand.NoBlock.Profset = _profset
                aCommand.NoBlock.FrmCatalogObj = _frmCatalog
                aCommand.NoBlock.Log = _log
                aCommand.NoBlock.CommandList.AddRange(aCommand.BuildCommandList(paramList(2).Trim("{}".ToCharArray())))
            Else
                ThrowParameterError(CMD_QUESTION, 3, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_status(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_status = Nothing

            If paramList.Count = 1 Then
                aCommand = New Command_status
                aCommand.Message = paramList(0)
            Else
                ThrowParameterError(CMD_STATUS, 1, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_statusoff(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_statusoff = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_statusoff
            Else
                ThrowParameterError(CMD_STATUSOFF, 0, unidentified)
            End If

            Return aCommand
        End Function

        Private Function getCommand_endscript(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_endscript = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_endscript
            Else
                ThrowParameterError(CMD_ENDSCRIPT, 0, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_restartscript(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_restartscript = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_restartscript
            Else
                ThrowParameterError(CMD_RESTARTSCRIPT, 0, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_drawscreen(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_drawscreen = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_drawscreen
            Else
                ThrowParameterError(CMD_DRAWSCREEN, 0, unidentified)
            End If

            Return aCommand
        End Function
        Private Function getCommand_endapplication(ByRef paramList As List(Of String), ByVal unidentified As String) As abstractCommand
            Dim aCommand As Command_endapplication = Nothing

            If paramList.Count = 0 Then
                aCommand = New Command_endapplication
            Else
                ThrowParameterError(CMD_ENDAPPLICATION, 0, unidentified)
            End If

            Return aCommand
        End Function

        ''' <summary>
        ''' Used for both # lines and blank lines. Its Execute does nothing and returns True.
        ''' </summary>
        Private Function getCommand_comment() As abstractCommand
            Return New Command_comment
        End Function

    End Class
    ''' <summary>
    ''' Starts an external program and returns without waiting for it.
    ''' </summary>
    Private Class Command_run
        Inherits abstractCommand
        Private _execPathName As String
        Private _param As String

        Public Property ExecPathName() As String
            Get
                Return _execPathName
            End Get
            Set(ByVal value As String)
                _execPathName = value
            End Set
        End Property
        Public Property Param() As String
            Get
                Return _param
            End Get
            Set(ByVal value As String)
                _param = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            Try
                Dim proc As System.Diagnostics.Process
                ' Process.Start can return Nothing when no new process is started, for example
                ' when an existing process is reused. The check guards Dispose against that.
                proc = System.Diagnostics.Process.Start(_execPathName, _param)
                If proc IsNot Nothing Then proc.Dispose()
            Catch ex As System.Exception
                ' Wraps any start failure with the command name, the path and the parameters, and
                ' keeps the original as the inner exception. The wrapper reaches Exec's catch and
                ' stops the rest of the script.
                Throw New ApplicationException(String.Format("{0} の実行が失敗しました: " & vbCrLf & "{1}" & vbCrLf & "「{2}」「{3}」", "run", ex.Message, _execPathName, _param), ex)
            End Try
            ' Logged only after a successful start, because the failure path has already thrown.
            _log.Write(String.Format("  {0}: {1} {2}", "run", _execPathName, _param))
            Return True
        End Function
    End Class
    Private Class Command_runsync
        Inherits abstractCommand
        Private _execPathName As String
        Private _param As String

        Public Property ExecPathName() As String
            Get
                Return _execPathName
            End Get
            Set(ByVal value As String)
                _execPathName = value
            End Set
        End Property
        Public Property Param() As String
            Get
                Return _param
            End Get
            Set(ByVal value As String)
                _param = value
            End Set
        End Property
        ''' <summary>
        ''' Like Command_run, but blocks until the started program exits. The script and the UI
        ''' thread wait until then.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Try
                Dim proc As System.Diagnostics.Process
                proc = System.Diagnostics.Process.Start(_execPathName, _param)
                proc.WaitForExit()
                proc.Dispose()
            Catch ex As System.Exception
                Throw New ApplicationException(String.Format("{0} の実行が失敗しました: " & vbCrLf & "{1}" & vbCrLf & "「{2}」「{3}」", "runsync", ex.Message, _execPathName, _param), ex)
            End Try
            _log.Write(String.Format("  {0}: {1} {2}", "runsync", _execPathName, _param))
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Removes every book list entry whose file name matches a pattern. Only the list entry is
    ''' removed; the file stays on disk.
    ''' </summary>
    Private Class Command_removebook
        Inherits abstractCommand
        Private _filePathName As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        ''' <summary>
        ''' Returns True even when nothing matched; the miss is only logged.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim isItemRemoved As Boolean = False
' The For bound is read once when the loop starts. Each removal shifts later entries down, so the
' scan restarts from index 0.
restartRemoving:
            For i As Integer = 0 To _aokset.Booklists.Count - 1
                Dim fname As String
                fname = _aokset.Booklists(i).strBookFileName
                ' Like is a VB pattern match where * matches any run, ? one character, # one
                ' digit, and [..] a set. Both sides are lowered, so C:\Books\*.TXT also matches
                ' c:\books\a.txt.
                If fname.ToLower Like _filePathName.ToLower Then
                    _aokset.RemoveBookitem(i)
                    isItemRemoved = True
                    GoTo restartRemoving
                End If
            Next
            If isItemRemoved = False Then
                _log.Write(String.Format("  {0}: 削除対象のbookname({1})が存在しません", "removebook", _filePathName))
                Return True
            End If
            _log.Write(String.Format("  {0}: ({1})登録項目のクリアを行いました", "removebook", _filePathName))
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Removes the entry at a zero-based index given in the script.
    ''' </summary>
    Private Class Command_removebookat
        Inherits abstractCommand
        Private _itemAt As Integer

        Public Property ItemAt() As Integer
            Get
                Return _itemAt
            End Get
            Set(ByVal value As Integer)
                _itemAt = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            ' An index outside 0 to Count-1 is logged and not treated as a failure.
            If (0 <= _itemAt) And (_itemAt < _aokset.Booklists.Count) Then
                Dim fname As String
                fname = _aokset.Booklists(_itemAt).strBookFileName
                _aokset.RemoveBookitem(_itemAt)
                _log.Write(String.Format("  {0}: ({1})登録項目のクリアを行いました", "removebookat", fname))
            Else
                _log.Write(String.Format("  {0}: 削除対象のbookid({1})が存在しません", "removebookat", _itemAt))
                Return True
            End If
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Removes every list entry except those ending in .koneko. Files on disk are not touched.
    ''' </summary>
    Private Class Command_removeallbook
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            ' Walks backward so each removal only shifts entries that were already visited.
            For i As Integer = _aokset.Booklists.Count - 1 To 0 Step -1
                ' The check is case-insensitive, so x.KONEKO is kept too.
                If _aokset.Booklists(i).strBookFileName.ToLower.EndsWith(".koneko") Then
                    Continue For
                End If
                _aokset.RemoveBookitem(i)
            Next

            _log.Write(String.Format("  {0}: 全登録項目のクリアを行いました", "removeallbook"))
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Drops list entries whose file no longer exists on disk.
    ''' </summary>
    Private Class Command_removenofilebook
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            Dim isItemRemoved As Boolean = False

            For i As Integer = _aokset.Booklists.Count - 1 To 0 Step -1
                ' An entry is removed when File.Exists is False, which also covers paths the
                ' process cannot check.
                If IO.File.Exists(_aokset.Booklists(i).strBookFileName) Then
                    Continue For
                End If
                _aokset.RemoveBookitem(i)
                isItemRemoved = True
            Next

            If isItemRemoved = True Then
                _log.Write(String.Format("  {0}: 存在しない項目をクリアしました", "removenofilebook"))
            Else
                _log.Write(String.Format("  {0}: すべての項目はファイルが存在します(クリアは行われませんでした)", "removenofilebook"))
            End If
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Removes every matching list entry, as Command_removebook does, and also deletes the matching
    ''' files from disk.
    ''' </summary>
    Private Class Command_deletebook
        Inherits abstractCommand
        Private _filePathName As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        ''' <summary>
        ''' Restarts the scan after each removal for the same index-shifting reason as
        ''' Command_removebook.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim isItemRemoved As Boolean = False
restartRemoving:
            For i As Integer = 0 To _aokset.Booklists.Count - 1
                Dim fname As String
                fname = _aokset.Booklists(i).strBookFileName
                If fname.ToLower Like _filePathName.ToLower Then
                    Try
                        ' A failed delete is logged but does not stop the command. The entry is
                        ' still removed from the list on the next line.
                        IO.File.Delete(fname)
                    Catch ex As Exception
                        _log.Write(String.Format("! Error: {0} ファイル({1})の削除が失敗しました", "deletebook", _filePathName))
                    End Try
                    ' The entry is removed whether or not the file delete succeeded.
                    _aokset.RemoveBookitem(i)
                    isItemRemoved = True
                    GoTo restartRemoving
                End If
            Next
            If isItemRemoved = False Then
                _log.Write(String.Format("  {0}: 削除対象のbookname({1})が存在しません", "deletebook", _filePathName))
                Return True
            End If
            _log.Write(String.Format("  {0}: ({1})登録項目のクリアとファイルの削除を行いました", "deletebook", _filePathName))
            ' Called only when at least one entry was removed, so that the catalog's selection is
            ' refreshed after the list changed.
            _frmCatalog.SelectBook(-1)
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Deletes the file of the entry at a zero-based index and then removes that entry.
    ''' </summary>
    Private Class Command_deletebookat
        Inherits abstractCommand
        Private _itemAt As Integer

        Public Property ItemAt() As Integer
            Get
                Return _itemAt
            End Get
            Set(ByVal value As Integer)
                _itemAt = value
            End Set
        End Property
        ''' <summary>
        ''' Out-of-range indexes are only logged and still return True. Delete failures are logged
        ''' and do not block removing the entry.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            If (0 <= _itemAt) And (_itemAt < _aokset.Booklists.Count) Then
                Dim fname As String
                fname = _aokset.Booklists(_itemAt).strBookFileName
                Try
                    IO.File.Delete(_aokset.Booklists(_itemAt).strBookFileName)
                Catch ex As Exception
                    _log.Write(String.Format("! Error: {0} ファイル({1})の削除が失敗しました", "deletebookat", _aokset.Booklists(_itemAt).strBookFileName))
                End Try
                _aokset.RemoveBookitem(_itemAt)
                _log.Write(String.Format("  {0}: ({1})登録項目のクリアとファイルの削除を行いました", "deletebookat", fname))
            Else
                _log.Write(String.Format("! Error: {0} 削除対象のbookid({1})が存在しません", "removebookat", _itemAt))
            End If
            Return True
        End Function

    End Class
    ''' <summary>
    ''' Deletes the file of every entry, and removes the entry, except for entries ending in
    ''' .koneko.
    ''' </summary>
    Private Class Command_deleteallbook
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            ' Walks backward so removals do not shift entries not yet visited.
            For i As Integer = _aokset.Booklists.Count - 1 To 0 Step -1
                If _aokset.Booklists(i).strBookFileName.ToLower.EndsWith(".koneko") Then
                    Continue For
                End If
                ' The entry whose path matches this session's log file is only dropped from the
                ' list. The log file itself is not deleted.
                If _log.LogFileName.ToLower = _aokset.Booklists(i).strBookFileName.ToLower Then
                    _aokset.RemoveBookitem(i)
                    Continue For
                End If
                Try
                    ' A failed delete is logged and the entry is still removed on the next line.
                    IO.File.Delete(_aokset.Booklists(i).strBookFileName)
                Catch ex As Exception
                    _log.Write(String.Format("! Error: {0} ファイル({1})の削除が失敗しました", "deletebookat", _aokset.Booklists(i).strBookFileName))
                End Try
                _aokset.RemoveBookitem(i)
            Next

            _log.Write(String.Format("  {0}: 全登録項目のクリアとファイルの削除を行いました", "deleteallbook"))
            ' Always called here, even when the list was empty.
            _frmCatalog.SelectBook(-1)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Adds every file matching a wildcard path, searching one folder with no subfolders, with a
    ''' title chosen by the name flag.
    ''' </summary>
    Private Class Command_addbookfile
        Inherits abstractCommand
        ''' <summary>
        ''' Protected so that Command_addnewbookfile can reuse the path and flag.
        ''' </summary>
        Protected _filePathName As String
        Protected _nameflag As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        Public Property NameFlag() As String
            Get
                Return _nameflag
            End Get
            Set(ByVal value As String)
                _nameflag = value
            End Set
        End Property
        ''' <summary>
        ''' Returns False only when the name flag is unknown. Every matched file is still added in
        ''' that case, titled by its file name.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            Dim files As New List(Of String)
            Dim title As String
            Dim firstline As String
            Dim secondline As String
            ' The path is split into a folder and a pattern, so C:\books\*.txt searches C:\books
            ' for *.txt. A missing folder makes GetFiles throw, which stops the script in Exec.
            getAllFiles(IO.Path.GetDirectoryName(_filePathName), IO.Path.GetFileName(_filePathName), files)
            If 0 < files.Count Then
                For Each fname As String In files
                    title = IO.Path.GetFileNameWithoutExtension(fname)
                    firstline = ""
                    secondline = ""
                    ' The flag is compared in lower case. Each name_* choice reads at most the
                    ' first two lines of the book file.
                    Select Case _nameflag.ToLower
                        ' Empty on purpose: the title stays the file name without its extension,
                        ' set just above.
                        Case "name_filename"
                        Case "name_1stline"
                            ' If the file cannot be read, getFileContent returns False and the
                            ' file-name title is kept.
                            If getFileContent(fname, firstline, secondline) Then
                                title = firstline
                            End If
                        Case "name_1stlineand2ndline"
                            If getFileContent(fname, firstline, secondline) Then
                                ' For a file whose lines are Title and Author, this gives "Title
                                ' Author". The flag below gives "Author Title".
                                title = firstline & " " & secondline
                            End If
                        Case "name_2ndlineand1stline"
                            If getFileContent(fname, firstline, secondline) Then
                                title = secondline & " " & firstline
                            End If
                        ' An unknown flag is logged again for every file, and the file is still
                        ' added.
                        Case Else
                            _log.Write(String.Format("! Error: {0} 指定されたタイトル指定フラグ({1})は無効です", "addbookfile", _nameflag))
                            chkseq = False
                    End Select
                    ' Uses 1900/01/01, the same date that the reset-bookmark commands write into
                    ' dtLastRead.
                    _aokset.AddBookitem(title, fname, 0, DateTime.Parse("1900/01/01"))
                Next
                _log.Write(String.Format("  {0}: ({1}) {2}ファイルを追加しました", "addbookfile", _filePathName, files.Count))
            Else
                _log.Write(String.Format("  {0}: 追加ファイル({1})が存在しません", "addbookfile", _filePathName))
            End If

            Return chkseq
        End Function
        ''' <summary>
        ''' Searches a single folder with no recursion, unlike the same-named helper in
        ''' Command_addbooksubfolder.
        ''' </summary>
        Protected Sub getAllFiles(ByVal folder As String, ByVal searchPattern As String, ByRef files As List(Of String))
            Dim fname() As String = System.IO.Directory.GetFiles(folder, searchPattern)
            files.AddRange(fname)
        End Sub
        ''' <summary>
        ''' Reads the first two lines as Shift_JIS into the ByRef strings. They come back trimmed
        ''' and at most 100 characters long. It returns False only if reading throws.
        ''' </summary>
        Protected Function getFileContent(ByVal filePathName As String, ByRef firstline As String, ByRef secondline As String) As Boolean
            Dim chkseq As Boolean = True
            Try
                ' A missing file is not an error. The lines keep what the caller passed in, which
                ' are empty strings, and the result stays True.
                If IO.File.Exists(filePathName) Then
                    Using reader As New IO.StreamReader(filePathName, System.Text.Encoding.GetEncoding("Shift_JIS"))
                        firstline = reader.ReadLine
                        secondline = reader.ReadLine
                    End Using
                End If
            Catch ex As Exception
                chkseq = False
            End Try

            ' ReadLine returns Nothing at end of file, so a one-line file gets an empty second
            ' line.
            If firstline Is Nothing Then firstline = ""
            If secondline Is Nothing Then secondline = ""
            If 0 < firstline.Length Then
                firstline = firstline.Trim
                ' After trimming, a 150-character line keeps its first 100 characters. A line of
                ' exactly 100 is unchanged.
                If 100 <= firstline.Length Then
                    firstline = firstline.Substring(0, 100)
                End If
            End If
            If 0 < secondline.Length Then
                secondline = secondline.Trim
                If 100 <= secondline.Length Then
                    secondline = secondline.Substring(0, 100)
                End If
            End If

            Return chkseq
        End Function
    End Class
    ''' <summary>
    ''' Same as Command_addbookfile, but skips files already in the book list, so running it again
    ''' adds nothing new.
    ''' </summary>
    Private Class Command_addnewbookfile
        Inherits Command_addbookfile

        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            Dim files As New List(Of String)
            Dim title As String
            Dim firstline As String
            Dim secondline As String
            Dim addbookcount As Integer = 0
            getAllFiles(IO.Path.GetDirectoryName(_filePathName), IO.Path.GetFileName(_filePathName), files)
            If 0 < files.Count Then
                For Each strBookfilename As String In files
                    ' Already-listed files are skipped before any title work and are not counted.
                    If _aokset.IsFileAdded(strBookfilename) Then
                        Continue For
                    End If
                    title = IO.Path.GetFileNameWithoutExtension(strBookfilename)
                    firstline = ""
                    secondline = ""
                    Select Case _nameflag.ToLower
                        Case "name_filename"
                        Case "name_1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline
                            End If
                        Case "name_1stlineand2ndline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline & " " & secondline
                            End If
                        Case "name_2ndlineand1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = secondline & " " & firstline
                            End If
                        Case Else
                            _log.Write(String.Format("! Error: {0} 指定されたタイトル指定フラグ({1})は無効です", "addnewbookfile", _nameflag))
                            chkseq = False
                    End Select
                    _aokset.AddBookitem(title, strBookfilename, 0, DateTime.Parse("1900/01/01"))
                    ' Only new entries are counted, so the "not found" message also appears when
                    ' every match was already listed.
                    addbookcount += 1
                Next
            End If
            If 0 < addbookcount Then
                _log.Write(String.Format("  {0}: ({1}) {2}ファイルを追加しました", "addnewbookfile", _filePathName, addbookcount))
            Else
                _log.Write(String.Format("  {0}: 追加ファイル({1})が存在しません", "addnewbookfile", _filePathName))
            End If
            Return chkseq
        End Function
    End Class
    ''' <summary>
    ''' Adds matching files from a folder and all of its subfolders, with a title chosen by the name
    ''' flag.
    ''' </summary>
    Private Class Command_addbooksubfolder
        Inherits abstractCommand
        Protected _folderPath As String
        Protected _fileSelector As String
        Protected _nameflag As String

        Public Property FolderPath() As String
            Get
                Return _folderPath
            End Get
            Set(ByVal value As String)
                _folderPath = value
            End Set
        End Property
        Public Property FileSelector() As String
            Get
                Return _fileSelector
            End Get
            Set(ByVal value As String)
                _fileSelector = value
            End Set
        End Property
        Public Property NameFlag() As String
            Get
                Return _nameflag
            End Get
            Set(ByVal value As String)
                _nameflag = value
            End Set
        End Property
        ''' <summary>
        ''' The folder and pattern come as separate parameters here, not as one wildcard path.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            Dim files As New List(Of String)
            Dim title As String
            Dim firstline As String
            Dim secondline As String
            getAllFiles(_folderPath, _fileSelector, files)
            If 0 < files.Count Then
                For Each strBookfilename As String In files
                    title = IO.Path.GetFileNameWithoutExtension(strBookfilename)
                    firstline = ""
                    secondline = ""
                    Select Case _nameflag.ToLower
                        Case "name_filename"
                        Case "name_1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline
                            End If
                        Case "name_1stlineand2ndline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline & " " & secondline
                            End If
                        Case "name_2ndlineand1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = secondline & " " & firstline
                            End If
                        Case Else
                            _log.Write(String.Format("! Error: {0} 指定されたタイトル指定フラグ({1})は無効です", "addbooksubfolder", _nameflag))
                            chkseq = False
                    End Select
                    _aokset.AddBookitem(title, strBookfilename, 0, DateTime.Parse("1900/01/01"))
                Next
                _log.Write(String.Format("  {0}: ({1},{2}) {3}ファイルを追加しました", "addbooksubfolder", _folderPath, _fileSelector, files.Count))
            Else
                _log.Write(String.Format("  {0}: 追加ファイル({1},{2})が存在しません", "addbooksubfolder", _folderPath, _fileSelector))
            End If

            Return chkseq
        End Function
        ''' <summary>
        ''' Collects a folder's own matches first, then goes depth-first into each subfolder. A
        ''' folder that cannot be read throws and ends the whole scan.
        ''' </summary>
        Protected Sub getAllFiles(ByVal folder As String, ByVal searchPattern As String, ByRef files As List(Of String))
            Dim fname() As String = System.IO.Directory.GetFiles(folder, searchPattern)
            files.AddRange(fname)

            Dim dirname() As String
            dirname = System.IO.Directory.GetDirectories(folder)
            For Each d As String In dirname
                getAllFiles(d, searchPattern, files)
            Next

        End Sub
        ''' <summary>
        ''' Same behavior as the helper in Command_addbookfile: two Shift_JIS lines, trimmed and cut
        ''' to 100 characters, False only when reading throws.
        ''' </summary>
        Protected Function getFileContent(ByVal filePathName As String, ByRef firstline As String, ByRef secondline As String) As Boolean
            Dim chkseq As Boolean = True
            Try
                If IO.File.Exists(filePathName) Then
                    Using reader As New IO.StreamReader(filePathName, System.Text.Encoding.GetEncoding("Shift_JIS"))
                        firstline = reader.ReadLine
                        secondline = reader.ReadLine
                    End Using
                End If
            Catch ex As Exception
                chkseq = False
            End Try

            If firstline Is Nothing Then firstline = ""
            If secondline Is Nothing Then secondline = ""
            If 0 < firstline.Length Then
                firstline = firstline.Trim
                If 100 <= firstline.Length Then
                    firstline = firstline.Substring(0, 100)
                End If
            End If
            If 0 < secondline.Length Then
                secondline = secondline.Trim
                If 100 <= secondline.Length Then
                    secondline = secondline.Substring(0, 100)
                End If
            End If

            Return chkseq
        End Function
    End Class
    ''' <summary>
    ''' Recursive add that skips files already in the book list and counts only the new ones.
    ''' </summary>
    Private Class Command_addnewbooksubfolder
        Inherits Command_addbooksubfolder

        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            Dim files As New List(Of String)
            Dim title As String
            Dim firstline As String
            Dim secondline As String
            Dim addbookcount As Integer = 0
            getAllFiles(_folderPath, _fileSelector, files)
            If 0 < files.Count Then
                For Each strBookfilename As String In files
                    ' Checked before the title is built, so files already listed are never opened.
                    If _aokset.IsFileAdded(strBookfilename) Then
                        Continue For
                    End If
                    title = IO.Path.GetFileNameWithoutExtension(strBookfilename)
                    firstline = ""
                    secondline = ""
                    Select Case _nameflag.ToLower
                        Case "name_filename"
                        Case "name_1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline
                            End If
                        Case "name_1stlineand2ndline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = firstline & " " & secondline
                            End If
                        Case "name_2ndlineand1stline"
                            If getFileContent(strBookfilename, firstline, secondline) Then
                                title = secondline & " " & firstline
                            End If
                        Case Else
                            _log.Write(String.Format("! Error: {0} 指定されたタイトル指定フラグ({1})は無効です", "addbooksubfolder", _nameflag))
                            chkseq = False
                    End Select
                    _aokset.AddBookitem(title, strBookfilename, 0, DateTime.Parse("1900/01/01"))
                    addbookcount += 1
                Next
            End If
            If 0 < addbookcount Then
                _log.Write(String.Format("  {0}: ({1},{2}) {3}ファイルを追加しました", "addbooksubfolder", _folderPath, _fileSelector, addbookcount))
            Else
                _log.Write(String.Format("  {0}: 追加ファイル({1},{2})が存在しません", "addbooksubfolder", _folderPath, _fileSelector))
            End If
            Return chkseq
        End Function

    End Class

    ''' <summary>
    ''' Reorders the book list by one of five keys named in the script.
    ''' </summary>
    Private Class Command_sortbook
        Inherits abstractCommand
        Private _sortFlag As String

        Public Property SortFlag() As String
            Get
                Return _sortFlag
            End Get
            Set(ByVal value As String)
                _sortFlag = value
            End Set
        End Property
        ''' <summary>
        ''' An unknown flag is logged and returns False, and the list is left as it was.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            ' Every valid case also calls SelectBook with -1 once the list has been reordered.
            Select Case _sortFlag.ToLower
                Case "name"
                    _aokset.SortBookName()
                    _frmCatalog.SelectBook(-1)
                    _log.Write(String.Format("  {0}: 名前順にソートしました", "sortbook"))
                Case "fullpath"
                    _aokset.SortFullPath()
                    _frmCatalog.SelectBook(-1)
                    _log.Write(String.Format("  {0}: ファイルパス順にソートしました", "sortbook"))
                Case "lastread"
                    _aokset.SortLastRead()
                    _frmCatalog.SelectBook(-1)
                    _log.Write(String.Format("  {0}: 最後に読んだ日付順にソートしました", "sortbook"))
                Case "lastupdate"
                    _aokset.SortLastUpdate()
                    _frmCatalog.SelectBook(-1)
                    _log.Write(String.Format("  {0}: ファイルの更新日付順(昇順)にソートしました", "sortbook"))
                Case "lastupdateinvert"
                    _aokset.SortLastUpdateInvert()
                    _frmCatalog.SelectBook(-1)
                    _log.Write(String.Format("  {0}: ファイルの更新日付順(降順)にソートしました", "sortbook"))
                Case Else
                    _log.Write(String.Format("! Error: {0} 指定されたソートフラグ({1})は無効です", "sortbook", _sortFlag))
                    chkseq = False
            End Select
            Return chkseq
        End Function
    End Class

    ''' <summary>
    ''' Groups the .koneko entries and the script log entries at the top or the bottom of the book
    ''' list.
    ''' </summary>
    Private Class Command_konekoscriptfile
        Inherits abstractCommand
        Private _moveFlag As String

        Public Property MoveFlag() As String
            Get
                Return _moveFlag
            End Get
            Set(ByVal value As String)
                _moveFlag = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False only for an unknown flag. For either valid flag the result is .koneko
        ''' entries outermost, then log entries, then the remaining books.
        ''' </summary>
        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True

            Select Case _moveFlag.ToLower
                Case "move_top"
                    ' Each log entry found is passed to MoveBookItem with 0, the top of the list,
                    ' before the .koneko grouping below runs.
                    For i As Integer = 0 To _aokset.Booklists.Count - 1
                        ' ? matches exactly one character, so only logs from single-character
                        ' profile numbers match. The comparison uses the lowered file name.
                        If IO.Path.GetFileName(_aokset.Booklists(i).strBookFileName.ToLower) Like "konekoscript_?_log.txt" Then
                            _aokset.MoveBookItem(i, 0)
                        End If

                    Next
                    ' False until a non-.koneko entry is seen. Leading .koneko entries are
                    ' skipped; a .koneko entry found after another entry is moved to index 0 and
                    ' the scan restarts.
                    Dim isFirstKoneko As Boolean
' The scan repeats until all .koneko entries sit at the top. For example, [k1, A, k2] becomes [k2,
' k1, A] after one move.
restartMovingKoneko:
                    isFirstKoneko = False
                    For i As Integer = 0 To _aokset.Booklists.Count - 1
                        If _aokset.Booklists(i).strBookFileName.ToLower.EndsWith(".koneko") Then
                            If isFirstKoneko = False Then
                                Continue For
                            Else
                                _aokset.MoveBookItem(i, 0)
                                GoTo restartMovingKoneko
                            End If
                        End If
                        isFirstKoneko = True
                    Next

                    _log.Write(String.Format("  {0}: .konekoファイルを本棚上方へ移動しました", "konekoscriptfile"))
                ' Mirror of move_top: .koneko entries are gathered at the end first, then log
                ' entries are moved after them.
                Case "move_bottom"
                    Dim isFirstFile As Boolean

restartMovingKonekoBottom:
                    isFirstFile = False
                    ' Scans from the end, skipping the trailing run of .koneko entries. The first
                    ' .koneko entry found above a non-.koneko entry is moved to the end and the
                    ' scan restarts.
                    For i As Integer = _aokset.Booklists.Count - 1 To 0 Step -1
                        If _aokset.Booklists(i).strBookFileName.ToLower.EndsWith(".koneko") Then
                            If isFirstFile = False Then
                                Continue For
                            Else
                                ' GetBookitemCount is passed as the target, the position just past
                                ' the last entry.
                                _aokset.MoveBookItem(i, _aokset.GetBookitemCount)
                                GoTo restartMovingKonekoBottom
                            End If
                        End If
                        isFirstFile = True
                    Next

                    ' Each move shifts the entries after it up by one, so nMovedLogs keeps the
                    ' scan on the entry that comes next.
                    Dim nMovedLogs As Integer = 0
                    For i As Integer = 0 To _aokset.Booklists.Count - 1
                        If IO.Path.GetFileName(_aokset.Booklists(i - nMovedLogs).strBookFileName.ToLower) Like "konekoscript_?_log.txt" Then
                            _aokset.MoveBookItem(i - nMovedLogs, _aokset.GetBookitemCount)
                            nMovedLogs += 1
                        End If

                    Next
                    _log.Write(String.Format("  {0}: .konekoファイルを本棚下方へ移動しました", "konekoscriptfile"))
                Case Else
                    _log.Write(String.Format("! Error: {0} 指定された処理フラグ({1})は無効です", "konekoscriptfile", _moveFlag))
                    chkseq = False
            End Select
            Return chkseq
        End Function
    End Class

    ''' <summary>
    ''' Opens the first book whose file name matches a wildcard pattern, compared in lower case.
    ''' </summary>
    Private Class Command_openbook
        Inherits abstractCommand
        Private _filePathName As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            Dim openidx As Integer = -1
            For i As Integer = 0 To _aokset.Booklists.Count - 1
                Dim fname As String
                fname = _aokset.Booklists(i).strBookFileName
                ' Exit For stops at the first match, so a pattern matching several books opens
                ' only the earliest in list order.
                If fname.ToLower Like _filePathName.ToLower Then
                    openidx = i
                    Exit For
                End If
            Next

            ' Returns False without throwing, so the script continues, but Exec will report
            ' failure.
            If openidx < 0 Then
                _log.Write(String.Format("! Error: {0} 本棚に指定されたファイル({1})は存在しません", "openbook", _filePathName))
                Return False
            End If

            ' The index passed here is a position in Booklists, which the catalog is expected to
            ' share.
            _frmCatalog.OpenBook(openidx)
            _log.Write(String.Format("  {0}: 項目({1})の本を開きました", "openbook", _filePathName))
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Opens the book at a zero-based index. Out-of-range indexes return False.
    ''' </summary>
    Private Class Command_openbookat
        Inherits abstractCommand
        Private _itemAt As Integer

        Public Property ItemAt() As Integer
            Get
                Return _itemAt
            End Get
            Set(ByVal value As Integer)
                _itemAt = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            If (0 <= _itemAt) And (_itemAt < _aokset.Booklists.Count) Then
                _frmCatalog.OpenBook(_itemAt)
                _log.Write(String.Format("  {0}: 項目({1})の本を開きました", "openbookat", _itemAt))
            Else
                _log.Write(String.Format("! Error: {0} 本棚に指定された項目({1})は存在しません", "openbookat", _itemAt))
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Clears the automatic bookmark and the last-read date of every entry matching a pattern.
    ''' </summary>
    Private Class Command_resetbookmark
        Inherits abstractCommand
        Private _filePathName As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            Dim resetflag As Boolean = False
            For i As Integer = 0 To _aokset.Booklists.Count - 1
                Dim fname As String
                fname = _aokset.Booklists(i).strBookFileName
                ' Unlike removebook and openbook, neither side is lowered, so the pattern must
                ' match the stored path's case.
                If fname Like _filePathName Then
                    ' Resetting writes 0 into posBookMarkAuto and 1900/01/01 into dtLastRead, the
                    ' same date new entries are added with.
                    _aokset.Booklists(i).posBookMarkAuto = 0
                    _aokset.Booklists(i).dtLastRead = CDate("1900/01/01")
                    resetflag = True
                End If
            Next
            If resetflag = False Then
                _log.Write(String.Format("! Error: {0} 本棚に指定されたファイル({1})は存在しません", "resetbookmark", _filePathName))
            End If
            _log.Write(String.Format("  {0}: 項目({1})のbookmarkをクリアしました", "resetbookmark", _filePathName))
            ' False when nothing matched. The clearing message above is logged in both cases.
            Return resetflag
        End Function
    End Class
    ''' <summary>
    ''' Clears the bookmark of the entry at a zero-based index.
    ''' </summary>
    Private Class Command_resetbookmarkat
        Inherits abstractCommand
        Private _itemAt As Integer

        Public Property ItemAt() As Integer
            Get
                Return _itemAt
            End Get
            Set(ByVal value As Integer)
                _itemAt = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            If (0 <= _itemAt) And (_itemAt < _aokset.Booklists.Count) Then
                _aokset.Booklists(_itemAt).posBookMarkAuto = 0
                _aokset.Booklists(_itemAt).dtLastRead = CDate("1900/01/01")
                _log.Write(String.Format("  {0}: 項目({1})のbookmarkをクリアしました", "resetbookmarkat", _itemAt))
            Else
                _log.Write(String.Format("! Error: {0} 本棚に指定された項目({1})は存在しません", "resetbookmarkat", _itemAt))
                ' Out-of-range indexes are logged but still count as success, unlike openbookat
                ' and selectbookat.
                Return True
            End If
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Clears every entry's automatic bookmark and last-read date, with no filtering.
    ''' </summary>
    Private Class Command_resetallbookmark
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean

            For i As Integer = 0 To _aokset.Booklists.Count - 1
                _aokset.Booklists(i).posBookMarkAuto = 0
                _aokset.Booklists(i).dtLastRead = CDate("1900/01/01")
            Next
            _log.Write(String.Format("  {0}: すべての項目のbookmarkをクリアしました", "resetallbookmark"))
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Selects the first catalog entry whose file name matches a pattern.
    ''' </summary>
    Private Class Command_selectbook
        Inherits abstractCommand
        Private _filePathName As String

        Public Property FilePathName() As String
            Get
                Return _filePathName
            End Get
            Set(ByVal value As String)
                _filePathName = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            Dim selectflag As Boolean = False
            For i As Integer = 0 To _aokset.Booklists.Count - 1
                Dim fname As String
                fname = _aokset.Booklists(i).strBookFileName
                ' Case-sensitive like resetbookmark, and it stops at the first match.
                If fname Like _filePathName Then
                    _frmCatalog.SelectBook(i)
                    selectflag = True
                    Exit For
                End If
            Next
            If selectflag = False Then
                _log.Write(String.Format("! Error: {0} 本棚に指定されたファイル({1})は存在しません", "resetbookmark", _filePathName))
            End If
            Return selectflag
        End Function
    End Class
    ''' <summary>
    ''' Selects the entry at a zero-based index and returns False when the index is out of range.
    ''' </summary>
    Private Class Command_selectbookat
        Inherits abstractCommand
        Private _itemAt As Integer

        Public Property ItemAt() As Integer
            Get
                Return _itemAt
            End Get
            Set(ByVal value As Integer)
                _itemAt = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean

            If (0 <= _itemAt) And (_itemAt < _aokset.Booklists.Count) Then
                _frmCatalog.SelectBook(_itemAt)
            Else
                _log.Write(String.Format("! Error: {0} 本棚に指定された項目({1})は存在しません", "selectbookat", _itemAt))
                Return False
            End If

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Shows a modal message box and holds the script until the user closes it.
    ''' </summary>
    Private Class Command_message
        Inherits abstractCommand
        Private _message As String

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            If 0 < _message.Length Then
                ' Only a non-empty message is shown. An empty parameter, such as from message "",
                ' returns False.
                MsgBox(_message)
            Else
                _log.Write(String.Format("! Error: {0} 表示するメッセージが指定されていません", "message"))
                Return False
            End If

            Return True
        End Function
    End Class
    ''' <summary>
    ''' Asks a yes/no question and runs one of two nested blocks built at parse time.
    ''' </summary>
    Private Class Command_question
        Inherits abstractCommand
        Private _message As String
        ''' <summary>
        ''' Both blocks are created with the command. getCommand_question fills them and gives them
        ''' the shared objects.
        ''' </summary>
        Private _commandblock_yes As New Command_block
        Private _commandblock_no As New Command_block

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
            End Set
        End Property
        Public ReadOnly Property YesBlock() As Command_block
            Get
                Return _commandblock_yes
            End Get
        End Property
        Public ReadOnly Property NoBlock() As Command_block
            Get
                Return _commandblock_no
            End Get
        End Property
        Public Overrides Function Execute() As Boolean
            If 0 < _message.Length Then
                ' Any answer other than Yes, including closing the box, runs the no block. Control
                ' exceptions from the chosen block, such as endscript, pass straight up to Exec.
                If MsgBox(_message, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Return _commandblock_yes.Execute()
                Else
                    Return _commandblock_no.Execute()
                End If
            Else
                _log.Write(String.Format("! Error: {0} 表示するメッセージが指定されていません", "question"))
                Return False
            End If
        End Function
    End Class

    ''' <summary>
    ''' Shows a text through the catalog form's status display.
    ''' </summary>
    Private Class Command_status
        Inherits abstractCommand
        Private _message As String

        Public Property Message() As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
            End Set
        End Property
        Public Overrides Function Execute() As Boolean
            If 0 < _message.Length Then
                _frmCatalog.ShowStatus(_message)
            Else
                _log.Write(String.Format("! Error: {0} 表示するメッセージが指定されていません", "status"))
                Return False
            End If

            Return True
        End Function
    End Class
    ''' <summary>
    ''' Hides the status display. It takes no parameters and always succeeds.
    ''' </summary>
    Private Class Command_statusoff
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            _frmCatalog.HideStatus()
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Ends the script by throwing. Exec catches the exception and treats it as a normal finish.
    ''' </summary>
    Private Class Command_endscript
        Inherits abstractCommand
        Public Overrides Function Execute() As Boolean
            _log.Write(String.Format("  {0}: ", "endscript"))
            ' The exception passes through every enclosing Command_block and question without
            ' being caught, so no later command runs.
            Throw New ExitException()
        End Function
    End Class
    ''' <summary>
    ''' Throws so that Exec starts the whole parsed script again from its first command.
    ''' </summary>
    Private Class Command_restartscript
        Inherits abstractCommand
        Public Overrides Function Execute() As Boolean
            _log.Write(String.Format("  {0}: ", "restartscript"))
            Throw New RestartException()
        End Function
    End Class
    ''' <summary>
    ''' Repaints the catalog form during the script, so earlier changes become visible before later
    ''' commands run.
    ''' </summary>
    Private Class Command_drawscreen
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            _log.Write(String.Format("  {0}: ", "drawscreen"))
            _frmCatalog.Refresh()
            ' Processes pending window messages such as the paint request from Refresh. Without it
            ' the form would stay stale until the script returned.
            Windows.Forms.Application.DoEvents()
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Stops the script and sets the end-application flag through Exec.
    ''' </summary>
    Private Class Command_endapplication
        Inherits abstractCommand
        Public Overrides Function Execute() As Boolean
            _log.Write(String.Format("  {0}: ", "endscript"))
            Throw New EndApplicationException()
        End Function
    End Class

    ''' <summary>
    ''' Ordered list of commands run as one unit. It serves as the script root and as each branch of
    ''' a question.
    ''' </summary>
    Private Class Command_block
        Inherits abstractCommand

        Private _commandList As New List(Of abstractCommand)

        Public ReadOnly Property CommandList() As List(Of abstractCommand)
            Get
                Return _commandList
            End Get
        End Property
        Public Overrides Function Execute() As Boolean
            Dim chkseq As Boolean = True
            ' Every command runs even after one returns False, so one failed step does not skip
            ' the rest. Only an exception stops the loop.
            For Each acommand As abstractCommand In _commandList
                If acommand.Execute() = False Then chkseq = False
            Next
            Return chkseq
        End Function
    End Class
    ''' <summary>
    ''' No-op for # lines and blank lines, kept in the list so each source line has an entry.
    ''' </summary>
    Private Class Command_comment
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Always reports failure when executed.
    ''' </summary>
    Private Class Command_error
        Inherits abstractCommand

        Public Overrides Function Execute() As Boolean
            Return False
        End Function
    End Class

End Class
