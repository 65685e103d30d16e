''' <summary>
''' Defines the script command keywords as public string constants, so other code can name each
''' command by a constant instead of a literal. Every value is the constant's name without the CMD_
''' prefix, in lowercase. The constants are grouped by what they act on: running scripts, the book
''' list, opening books and bookmarks, messages and status, and script or application control.
''' </summary>
Module konekoscript_command
    Public Const CMD_RUN As String = "run"                                  '0.89
    Public Const CMD_RUNSYNC As String = "runsync"                          '0.89

    ''' <summary>
    ''' Removal and deletion of books each come in three forms: a plain form, an "at" form and an
    ''' "all" form.
    ''' </summary>
    Public Const CMD_REMOVEBOOK As String = "removebook"                              '0.80
    Public Const CMD_REMOVEBOOKAT As String = "removebookat"                          '0.80
    Public Const CMD_REMOVEALLBOOK As String = "removeallbook"                        '0.80
    Public Const CMD_DELETEBOOK As String = "deletebook"                              '0.80
    Public Const CMD_DELETEBOOKAT As String = "deletebookat"                          '0.80
    Public Const CMD_DELETEALLBOOK As String = "deleteallbook"                        '0.80
    Public Const CMD_ADDBOOKFILE As String = "addbookfile"
    Public Const CMD_ADDBOOKSUBFOLDER As String = "addbooksubfolder"
    Public Const CMD_SORTBOOK As String = "sortbook"

    Public Const CMD_KONEKOSCRIPTFILE As String = "konekoscriptfile"        '0.83

    ''' <summary>
    ''' The open, bookmark-reset and select commands follow the same plain and "at" pairing, with
    ''' one "all" form for bookmark reset.
    ''' </summary>
    Public Const CMD_OPENBOOK As String = "openbook"
    Public Const CMD_OPENBOOKAT As String = "openbookat"
    Public Const CMD_RESETBOOKMARK As String = "resetbookmark"
    Public Const CMD_RESETBOOKMARKAT As String = "resetbookmarkat"
    Public Const CMD_RESETALLBOOKMARK As String = "resetallbookmark"
    Public Const CMD_SELECTBOOK As String = "selectbook"
    Public Const CMD_SELECTBOOKAT As String = "selectbookat"
    Public Const CMD_REMOVENOFILEBOOK As String = "removenofilebook"
    Public Const CMD_ADDNEWBOOKFILE As String = "addnewbookfile"
    Public Const CMD_ADDNEWBOOKSUBFOLDER As String = "addnewbooksubfolder"

    Public Const CMD_MESSAGE As String = "message"
    Public Const CMD_QUESTION As String = "question"
    Public Const CMD_STATUS As String = "status"
    Public Const CMD_STATUSOFF As String = "statusoff"

    ''' <summary>
    ''' These commands stop or restart the running script, redraw the screen or end the application.
    ''' </summary>
    Public Const CMD_ENDSCRIPT As String = "endscript"
    Public Const CMD_RESTARTSCRIPT As String = "restartscript"
    Public Const CMD_DRAWSCREEN As String = "drawscreen"
    Public Const CMD_ENDAPPLICATION As String = "endapplication"

End Module
