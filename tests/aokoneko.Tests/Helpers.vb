Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a fresh HOME for each test, Shift-JIS books, the program's private members, and
''' answers to modal dialogs given from a timer on the UI thread while the dialog runs.
''' </summary>
Module Helpers
    Public Home As String
    Private bHandlerSet As Boolean
    Private Failure As Exception

    ''' <summary>
    ''' Starts each test with no settings files in the Personal folder (HOME, which the test
    ''' command points at a temporary folder) and a new empty working folder for its books.
    ''' </summary>
    Function NewHome() As String
        If Not bHandlerSet Then
            ' An exception in a handler would show Mono's exception dialog and hold the run:
            ' the open forms are closed instead and the exception is thrown by the next NewHome.
            AddHandler Application.ThreadException, Sub(sender, e)
                                                        Failure = e.Exception
                                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                                            f.Close()
                                                        Next
                                                    End Sub
            bHandlerSet = True
        End If
        If Failure IsNot Nothing Then
            Dim ex As Exception = Failure
            Failure = Nothing
            Throw New Exception("an earlier handler failed", ex)
        End If
        Dim personal As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If Directory.Exists(Path.Combine(personal, "aozorakoneko")) Then Directory.Delete(Path.Combine(personal, "aozorakoneko"), True)
        Home = Path.Combine(personal, "t" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Home)
        Environment.CurrentDirectory = Home
        Return Home
    End Function

    Function WriteBook(ByVal name As String, ByVal text As String) As String
        Dim p As String = Path.Combine(Home, name)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllBytes(p, System.Text.Encoding.GetEncoding(932).GetBytes(text))
        Return p
    End Function

    Function NewSettings() As aokoneko_settings
        Dim s As New aokoneko_settings
        s.Init()
        Return s
    End Function

    Function NewProfile() As profile_settings
        Dim p As New profile_settings
        p.Init()
        Return p
    End Function

    Function Names(ByVal s As aokoneko_settings) As String
        Return String.Join(" ", s.Booklists.Select(Function(b) b.strBookName))
    End Function

    ''' <summary>
    ''' Lets the UI run for ms milliseconds, so timers fire.
    ''' </summary>
    Sub Wait(ByVal ms As Integer)
        Dim t As Date = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
        Loop
    End Sub

    Function GetField(ByVal obj As Object, ByVal name As String) As Object
        Return obj.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    Sub SetField(ByVal obj As Object, ByVal name As String, ByVal value As Object)
        obj.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).SetValue(obj, value)
    End Sub

    Function CallPrivate(ByVal obj As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return obj.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' The bookshelf as the program opens it, shown modeless so a test can drive it.
    ''' </summary>
    Function OpenCatalog(ByVal aokset As aokoneko_settings, Optional ByVal profset As profile_settings = Nothing) As frmCatalog
        If profset Is Nothing Then profset = NewProfile()
        Dim f As New frmCatalog
        f.SetSettingsObject(aokset)
        f.SetProfileObject(profset)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Function ShelfList(ByVal f As frmCatalog) As OwnerDrawnListBox
        Return CType(GetField(f, "_odlbBook"), OwnerDrawnListBox)
    End Function

    ''' <summary>
    ''' Runs act on the next form of that type (by class name) that is shown and was not open now.
    ''' </summary>
    Sub WhenShown(ByVal typeName As String, ByVal act As Action(Of Form))
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList
        Dim tm As New Timer
        tm.Interval = 50
        AddHandler tm.Tick, Sub()
                                Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible And x.GetType.Name = typeName And Not before.Contains(x))
                                If f IsNot Nothing Then
                                    tm.Stop()
                                    tm.Dispose()
                                    act(f)
                                End If
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box with result and adds its text to the list.
    ''' </summary>
    Function AnswerMessage(ByVal result As DialogResult, Optional ByVal texts As List(Of String) = Nothing) As List(Of String)
        If texts Is Nothing Then texts = New List(Of String)
        WhenShown("MessageBoxForm", Sub(f)
                      texts.Add(MessageText(f))
                      f.DialogResult = result
                  End Sub)
        Return texts
    End Function

    Function MessageText(ByVal f As Form) As String
        Dim fi As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fi Is Nothing Then Return f.Text
        Return CStr(fi.GetValue(f))
    End Function
End Module
