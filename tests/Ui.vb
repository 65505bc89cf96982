<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs WinForms code as the program does, and puts back what a test changed.</summary>
Friend Module Ui

    Private ReadOnly s_ui As Control = StartUiThread()

    ''' <summary>
    ''' Starts the one STA thread that pumps messages for all the tests, as the program's main thread
    ''' does: WinForms posts WebClient's events to the thread that made the first control.
    ''' </summary>
    Private Function StartUiThread() As Control
        Dim ready As New Threading.ManualResetEvent(False)
        Dim ui As Control = Nothing
        Dim t As New Threading.Thread(Sub()
                                          ui = New Control()
                                          ui.CreateControl()
                                          ready.Set()
                                          Application.Run()
                                      End Sub)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ready.WaitOne()
        Return ui
    End Function

    ''' <summary>Runs body on the UI thread and rethrows what it throws.</summary>
    Sub Run(ByVal body As Action)
        Dim failure As Exception = Nothing
        s_ui.Invoke(Sub()
                        Try
                            body()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Shows a new Form1 as the program does, so that its Load runs, and hands it to body.</summary>
    Sub WithForm1(ByVal body As Action(Of Form1))
        Run(Sub()
                Using f As New Form1()
                    f.Show()
                    Application.DoEvents()
                    body(f)
                    f.Close()
                End Using
            End Sub)
    End Sub

    ''' <summary>Serves folder as the list servers and the tool site (stubs/StubServer) for the length of body.</summary>
    Sub WithSite(ByVal folder As String, ByVal body As Action)
        Dim listener As Net.HttpListener = Global.StubServer.StubServer.Start(folder, 18089)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:18089/")
        Try
            body()
        Finally
            Net.WebRequest.DefaultWebProxy = Nothing
            listener.Close()
        End Try
    End Sub

    ''' <summary>Writes the list file of listUrl into site as the servers hold it, in Shift-JIS, and returns its folder.</summary>
    Function WriteList(ByVal site As String, ByVal listUrl As String, ByVal ParamArray lines() As String) As String
        Dim url As New Uri(listUrl)
        Dim folder As String = IO.Path.Combine(site, url.Host, IO.Path.GetDirectoryName(url.AbsolutePath.TrimStart("/"c)))
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllLines(IO.Path.Combine(folder, IO.Path.GetFileName(url.AbsolutePath)), lines, Text.Encoding.GetEncoding(932))
        Return folder
    End Function

    Function NewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Sets the three saved folders for the length of body, then puts the old ones back.</summary>
    Sub WithSettings(ByVal tf2 As String, ByVal l4d As String, ByVal l4d2 As String, ByVal body As Action)
        Dim s As My.MySettings = My.MySettings.Default
        Dim old() As String = {s.TF2BaseDir, s.L4DBaseDir, s.L4D2BaseDir}
        s.TF2BaseDir = tf2 : s.L4DBaseDir = l4d : s.L4D2BaseDir = l4d2
        Try
            body()
        Finally
            s.TF2BaseDir = old(0) : s.L4DBaseDir = old(1) : s.L4D2BaseDir = old(2)
            s.Save()
        End Try
    End Sub

    ''' <summary>Sets a value under HKEY_LOCAL_MACHINE for the length of body, then puts the old one back.</summary>
    Sub WithRegistry(ByVal keyPath As String, ByVal name As String, ByVal value As String, ByVal body As Action)
        Dim hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        ' The first key on the path that is not there yet is removed afterwards, with all below it.
        Dim parts() As String = keyPath.Split("\"c)
        Dim created As String = Nothing
        For i As Integer = 1 To parts.Length
            If hklm.OpenSubKey(String.Join("\", parts, 0, i)) Is Nothing Then
                created = String.Join("\", parts, 0, i)
                Exit For
            End If
        Next
        Dim key As Microsoft.Win32.RegistryKey = hklm.CreateSubKey(keyPath)
        Dim old As Object = key.GetValue(name)
        key.SetValue(name, value)
        Try
            body()
        Finally
            If created IsNot Nothing Then
                hklm.DeleteSubKeyTree(created)
            ElseIf old Is Nothing Then
                key.DeleteValue(name)
            Else
                key.SetValue(name, old)
            End If
            key.Close()
        End Try
    End Sub

End Module
