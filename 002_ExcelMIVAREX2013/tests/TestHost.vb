''' <summary>
''' Starts an add-in the way OfficeHost does, on a document written to a temporary file, and
''' answers the dialogs a job opens through the forms themselves.
''' </summary>
Public Module TestHost

    Public Const ENGINE_KEY As String = "Software\Quatevel\jBeijing7"

    ''' <summary>The engine stand-in's setup step, then a clean add-in key: the add-in starts as new.</summary>
    Public Sub Install(ByVal useLanguage As String, ByVal title As String, ByVal addInKey As String)
        JB7Setup.Write(useLanguage, title)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(ENGINE_KEY & "\" & addInKey, False)
    End Sub

    Private ReadOnly timers As New List(Of System.Windows.Forms.Timer)

    Public Function StartHost(ByVal addIn As System.Reflection.Assembly, ByVal document As String, ByVal extension As String) As OfficeHost.Session
        For Each t In timers
            t.Stop()
        Next
        timers.Clear()
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "host-" & Guid.NewGuid().ToString("N") & extension)
        System.IO.File.WriteAllText(path, document)
        Return OfficeHost.Session.Start(addIn, path)
    End Function

    ''' <summary>Runs answer on the first shown form of type T once a modal loop is running.</summary>
    Public Sub Answer(Of T As Form)(ByVal answer As Action(Of T))
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 50
        timers.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           timer.Stop()
                                           answer(CType(f, T))
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

''' <summary>Collects the text of every message box the job shows, and closes it.</summary>
    Public Function WatchMessages() As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 50
        timers.Add(timer)
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If field IsNot Nothing AndAlso f.Visible Then
                                           texts.Add(field.GetValue(f))
                                           f.Close()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return texts
    End Function

    Public Function RegValue(ByVal key As String, ByVal name As String) As Object
        Return Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & ENGINE_KEY & "\" & key, name, Nothing)
    End Function

End Module
