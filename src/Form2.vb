' Runs an update on a worker thread started when the form is shown. For each checked box in
' Form1's GroupBox1, StartUpdate calls GetFile, which downloads that server's tab-separated file
' list, then downloads each listed file, extracts archives with 7za.exe and sets creation times.
' Every UI change made from the worker goes through Me.Invoke with the delegate fields. The worker
' and the UI share two status fields: m_iAppStatus, which the Cancel button or the title-bar close
' sets to WAIT_STOP and the worker polls, and m_iDownLoadStatus, which GetFile sets to DOWNLOAD
' before each async download and then polls until the completion handler sets WAIT or ERROREND.
Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.ComponentModel

Public Class Form2
    ''' <summary>
    ''' Set at the start of StartUpdate; the WebClient event handlers also call Me.Invoke with these
    ''' fields, so they rely on that.
    ''' </summary>
    Private m_objWriteMessage As WriteMessageDelegate
    Private m_objSetProgressUnit As SetProgressUnitDelegate
    Private m_objSetProgressTotal As SetProgressTotalDelegate

    ''' <summary>
    ''' Starts as DOWNLOAD, which the completion handler needs in order to log a result; WndProc
    ''' closes the form automatically only when this is NORMAL_FINISH.
    ''' </summary>
    Private m_iAppStatus As EAPP_STATUS = EAPP_STATUS.DOWNLOAD
    ''' <summary>
    ''' WAIT means the last download succeeded, DOWNLOAD means one is running, and ERROREND means it
    ''' failed or was cancelled.
    ''' </summary>
    Private m_iDownLoadStatus As EDOWNLOAD_STATUS = EDOWNLOAD_STATUS.WAIT

    Private Sub Form2_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim objThread As Thread

        ' 更新ダウンロード処理を開始する
        objThread = New Thread(New ThreadStart(AddressOf StartUpdate))
        ' The work runs off the UI thread so the form keeps handling messages, and the Cancel
        ' button stays usable during the update.
        objThread.Start()
    End Sub

    ''' <summary>更新ダウンロード処理</summary>
    Private Sub StartUpdate()
        m_iAppStatus = EAPP_STATUS.DOWNLOAD

        m_objWriteMessage = New WriteMessageDelegate(AddressOf WriteMessage)
        m_objSetProgressUnit = New SetProgressUnitDelegate(AddressOf SetProgressUnit)
        m_objSetProgressTotal = New SetProgressTotalDelegate(AddressOf SetProgressTotal)
        Dim objChangeButton As ChangeButtonDelegate = AddressOf ChangeButton

        ' Indexed below by each checkbox's Name to get the URL of that server's file list.
        Dim objServerConfig As New ServerConfig(Form1.SelectedGame)

        Try
            Me.Invoke(m_objWriteMessage, New Object() {Color.Green, "アップデート開始" & vbCrLf})

            Dim iTotal As Integer = 0
            Dim iCounter As Integer = 0

            ' The first pass counts the checked boxes so the overall bar can show a percentage;
            ' the second pass does the work.
            For Each Ctrl As Control In Form1.Form1Instance.GroupBox1.Controls
                If TypeOf Ctrl Is CheckBox Then
                    Dim objCheckBox As CheckBox = CType(Ctrl, CheckBox)
                    If objCheckBox.Checked Then iTotal += 1
                End If
            Next

            For Each Ctrl As Control In Form1.Form1Instance.GroupBox1.Controls
                If TypeOf Ctrl Is CheckBox Then
                    Dim objCheckBox As CheckBox = CType(Ctrl, CheckBox)
                    ' After a stop request the remaining boxes are not processed, but the overall
                    ' bar is still updated for them.
                    If objCheckBox.Checked And Not (m_iAppStatus = EAPP_STATUS.WAIT_STOP) Then
                        Me.Invoke(m_objWriteMessage, New Object() {Color.Black, objCheckBox.Text & "に接続中" & vbCrLf})
                        ' GetFile catches its own exceptions, so a stop inside it returns here
                        ' normally and is only detected by the status check after the loop.
                        GetFile(objServerConfig(objCheckBox.Name).ListUrl)
                        iCounter += 1
                    End If
                    ' Runs for every checkbox, checked or not. With three checked boxes, the bar
                    ' reads CInt(1/3*100)=33, then 67, then 100.
                    Me.Invoke(m_objSetProgressTotal, New Object() {CInt(iCounter / iTotal * 100)})
                End If
            Next

            ' A stop request ends the run as ERROR_FINISH, so the auto-close in WndProc does not
            ' fire.
            If Not m_iAppStatus = EAPP_STATUS.WAIT_STOP Then
                ' アップデートが正常に完了
                Me.Invoke(m_objWriteMessage, New Object() {Color.Green, "アップデート完了" & vbCrLf})
                m_iAppStatus = EAPP_STATUS.NORMAL_FINISH
            Else
                ' アップデート中にユーザーによる中止要求があった
                m_iAppStatus = EAPP_STATUS.ERROR_FINISH
            End If
        Catch ex As Exception
            ' アップデート中にエラーが発生
            Me.Invoke(m_objWriteMessage, New Object() {Color.Red, ex.Message & vbCrLf})
            m_iAppStatus = EAPP_STATUS.ERROR_FINISH
        End Try

        ' Re-enables the button as "閉じる" whatever the outcome, which also re-enables the title-bar
        ' close in WndProc.
        Me.Invoke(objChangeButton, New Object() {"閉じる", True})
        m_objWriteMessage = Nothing
        m_objSetProgressUnit = Nothing
    End Sub

    ''' <summary>引数からインデックスファイルを取得し、要素ごとにDL等を行う</summary>
    ''' <param name="strIndexUrl">インデックスURL</param>
    Private Sub GetFile(ByVal strIndexUrl As String)
        Dim strIndexFilename As String = ""
        Dim downloadClient As WebClient = Nothing

        Try
            ' インデックスファイルを取得する
            Dim strBaseUrl As String
            Dim strLine() As String
            Dim strSkipDir As String
            Dim dateCreationTime As Date
            Dim Filename As String
            Dim strFileUrl As String
            Dim strCreateSevenZipFilename As String
            Dim strBaseDir As String

            If m_iAppStatus = EAPP_STATUS.WAIT_STOP Then
                Throw New ApplicationException("処理を中断しました。")
            End If

            ' The file name keeps its leading slash: for "a/b/list.txt" this gives "/list.txt" and
            ' the base URL "a/b", and the local copy goes to txtBaseDir.Text & "/list.txt".
            strIndexFilename = strIndexUrl.Substring(strIndexUrl.LastIndexOf("/"c))
            strBaseUrl = strIndexUrl.Substring(0, strIndexUrl.LastIndexOf("/"c))

            If downloadClient Is Nothing Then
                downloadClient = New WebClient
                AddHandler downloadClient.DownloadProgressChanged, AddressOf downloadClient_DownloadProgressChanged
                AddHandler downloadClient.DownloadFileCompleted, AddressOf downloadClient_DownloadFileCompleted
            End If
            Me.Invoke(m_objWriteMessage, New Object() {Color.Black, "ダウンロードリストファイル取得中"})

            m_iDownLoadStatus = EDOWNLOAD_STATUS.DOWNLOAD
            ' The list file is downloaded asynchronously, and the loop below polls every 500 ms
            ' until the completion handler changes the status.
            downloadClient.DownloadFileAsync(New Uri(strIndexUrl), Form1.Form1Instance.txtBaseDir.Text & strIndexFilename)
            While m_iDownLoadStatus = EDOWNLOAD_STATUS.DOWNLOAD
                Thread.Sleep(500)
            End While
            ' A failed list download skips this server only; the status is reset to WAIT so the
            ' next server starts cleanly.
            If Not m_iDownLoadStatus = EDOWNLOAD_STATUS.WAIT Then
                ' DL失敗の場合
                m_iDownLoadStatus = EDOWNLOAD_STATUS.WAIT
                Me.Invoke(m_objWriteMessage, New Object() {Color.Black, "このサーバーからの処理をスキップします" & vbCrLf})
                Exit Sub
            End If

            ' The list is read as code page 932 (Shift_JIS).
            Using objStreamReader As StreamReader = _
                New StreamReader(Form1.Form1Instance.txtBaseDir.Text & strIndexFilename, System.Text.Encoding.GetEncoding(932))
                ' strSkipDir holds the last folder the user chose not to create, so later entries in
                ' that folder are skipped without asking again until another folder is declined.
                strSkipDir = "\\\\\\\"

                ' Reads until the end of the stream; blank lines are skipped.
                While objStreamReader.Peek > -1
                    If m_iAppStatus = EAPP_STATUS.WAIT_STOP Then
                        downloadClient.Dispose()
                        downloadClient = Nothing
                        Throw New ApplicationException("処理を中断しました。")
                    End If

                    Dim strTempLine As String = objStreamReader.ReadLine()
                    If String.IsNullOrEmpty(strTempLine) Then Continue While

                    ' Each line must be exactly "<date>TAB<relative path>"; any other shape, or a
                    ' date IsDate rejects, aborts the whole list for this server.
                    strLine = strTempLine.Split(CType(vbTab, Char()))
                    If strLine.Length <> 2 Then
                        Throw New ApplicationException("ファイルリストの形式が不正です。")
                    End If
                    If Not IsDate(strLine(0)) Then
                        Throw New ApplicationException("ファイルリストから日付を取得できませんでした。")
                    End If

                    dateCreationTime = CType(strLine(0), Date)
                    ' For base "C:\Game\" and path "/data/a.7z", this gives "C:\Game\data\a.7z",
                    ' and the URL below is the base URL & "/data/a.7z".
                    Filename = Form1.Form1Instance.txtBaseDir.Text.TrimEnd("\"c) & "\" & strLine(1).Trim("/"c).Replace("/"c, "\"c)
                    Dim strRootDir As String = Path.GetFullPath(Form1.Form1Instance.txtBaseDir.Text.TrimEnd("\"c) & "\")
                    ' The resolved path must stay under the base folder; a path such as "../x"
                    ' that resolves outside it rejects the list.
                    If Not Path.GetFullPath(Filename).StartsWith(strRootDir, StringComparison.OrdinalIgnoreCase) Then
                        Throw New ApplicationException("ファイルリストの形式が不正です。")
                    End If
                    strFileUrl = strBaseUrl & "/" & strLine(1).Trim("/"c)
                    strBaseDir = Filename.Substring(0, Filename.LastIndexOf("\"c))
                    ' Entries whose folder matches the folder last declined with No are skipped
                    ' without asking again.
                    If strSkipDir = strBaseDir Then Continue While

                    If Directory.Exists(strBaseDir) = False Then
                        ' Yes creates the folder, No skips it as above, and Cancel stops the whole
                        ' list by throwing, which the Catch below logs.
                        Select Case MessageBox.Show("フォルダ " & strBaseDir & " は存在しません。作成してもよろしいですか？", "フォルダ作成の確認", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                            Case DialogResult.Yes
                                System.IO.Directory.CreateDirectory(strBaseDir)
                            Case DialogResult.No
                                strSkipDir = strBaseDir
                                Continue While
                            Case DialogResult.Cancel
                                Me.Invoke(m_objWriteMessage, New Object() {Color.Red, "中断中" & vbCrLf})
                                downloadClient.Dispose()
                                downloadClient = Nothing
                                Throw New ApplicationException("処理を中断しました。")
                        End Select
                    End If

                    ' Written without a line break so that the " - OK", " - SKIP" or error suffix
                    ' appears on the same log line.
                    Me.Invoke(m_objWriteMessage, New Object() {Color.Black, Filename})

                    strCreateSevenZipFilename = Filename

                    ' The name minus a known archive extension is the file expected after
                    ' extraction: "a.7z" gives "a", "a.tar.gz" gives "a.tar", and "a.zip" gives
                    ' "a". Other names stay unchanged.
                    Dim subString As String = Filename.Substring(Filename.Length - 3)
                    If subString = ".7z" OrElse subString = ".gz" Then
                        strCreateSevenZipFilename = Filename.Substring(0, Filename.Length - 3)
                    End If

                    subString = Filename.Substring(Filename.Length - 4)
                    If subString = ".zip" OrElse subString = ".bz2" OrElse subString = ".lzh" OrElse subString = ".rar" Then
                        strCreateSevenZipFilename = Filename.Substring(0, Filename.Length - 4)
                    End If

                    ' An existing file with that name counts as already done, so the download is
                    ' skipped.
                    If File.Exists(strCreateSevenZipFilename) Then
                        ' 解凍済み(skip)
                        Me.Invoke(m_objWriteMessage, New Object() {Color.Green, " - SKIP" & vbCrLf})
                    Else
                        ' ダウンロード開始
                        m_iDownLoadStatus = EDOWNLOAD_STATUS.DOWNLOAD
                        downloadClient.DownloadFileAsync(New Uri(strFileUrl), Filename)

                        ' The completion handler ends this wait. A stop request cancels the
                        ' download, and the client is set to Nothing so the Finally block does not
                        ' dispose it again.
                        While m_iDownLoadStatus = EDOWNLOAD_STATUS.DOWNLOAD
                            If m_iAppStatus = EAPP_STATUS.WAIT_STOP Then
                                downloadClient.CancelAsync()
                                downloadClient.Dispose()
                                downloadClient = Nothing
                                Throw New ApplicationException("処理を中断しました。")
                            End If

                            Thread.Sleep(400)
                        End While
                        ' A failed download moves on to the next entry; the handler has already
                        ' logged the reason.
                        If Not m_iDownLoadStatus = EDOWNLOAD_STATUS.WAIT Then
                            ' DL失敗の場合
                            m_iDownLoadStatus = EDOWNLOAD_STATUS.WAIT
                            Continue While
                        End If

                        '解凍する
                        If Filename <> strCreateSevenZipFilename Then
                            ' Extraction reports no progress, so the file bar switches to marquee
                            ' until it ends.
                            Me.Invoke(m_objSetProgressUnit, New Object() {0, ProgressBarStyle.Marquee})
                            Me.Invoke(m_objWriteMessage, New Object() {Color.Black, "圧縮ファイルを解凍中"})

                            Dim objProcessInfo As New ProcessStartInfo()
                            objProcessInfo.FileName = "7za.exe"
                            ' 7-Zip's "x" keeps folder paths, -o sets the output folder to the
                            ' archive's own folder, and -aoa overwrites existing files without
                            ' prompting.
                            objProcessInfo.Arguments = "x """ & Filename & """ -o""" & strBaseDir & """ -aoa"
                            objProcessInfo.CreateNoWindow = True
                            objProcessInfo.UseShellExecute = False
                            Dim objProcess As Process = Process.Start(objProcessInfo)

                            While objProcess.HasExited = False
                                ' Waits in 400 ms steps so a stop request can kill 7za within
                                ' about that time.
                                objProcess.WaitForExit(400)
                                If m_iAppStatus = EAPP_STATUS.WAIT_STOP Then
                                    objProcess.Kill()
                                    objProcess.Close()
                                    objProcess.Dispose()
                                    objProcess = Nothing
                                    Me.Invoke(m_objSetProgressUnit, New Object() {0, ProgressBarStyle.Continuous})
                                    Throw New ApplicationException("処理を中断しました。")
                                End If
                            End While
                            Dim iExitCode As Integer = objProcess.ExitCode
                            objProcess.Close()
                            objProcess.Dispose()
                            objProcess = Nothing

                            ' A failed extraction keeps the archive and skips only this file.
                            If iExitCode <> 0 Then
                                Me.Invoke(m_objSetProgressUnit, New Object() {0, ProgressBarStyle.Continuous})
                                Me.Invoke(m_objWriteMessage, New Object() {Color.Red, " - ERROR(圧縮ファイルを解凍できませんでした。)" & vbCrLf})
                                Continue While
                            End If

                            ' The archive is deleted only after 7za exits with code 0.
                            File.Delete(Filename)

                            Me.Invoke(m_objSetProgressUnit, New Object() {0, ProgressBarStyle.Continuous})
                            Me.Invoke(m_objWriteMessage, New Object() {Color.Blue, " - OK" & vbCrLf})
                        End If

                        ' タイムスタンプの設定
                        System.IO.File.SetCreationTime(strCreateSevenZipFilename, dateCreationTime)
                    End If
                End While
                objStreamReader.Close()
            End Using
        Catch ex As Exception
            ' Any failure, including a stop request, is logged and ends this server only;
            ' StartUpdate decides whether to continue.
            Me.Invoke(m_objWriteMessage, New Object() {Color.Red, " - ERROR(" & ex.Message & ")" & vbCrLf})
            Exit Sub
        Finally
            ' Dispose runs here only when no stop path has already disposed the client and set it
            ' to Nothing.
            If Not downloadClient Is Nothing Then downloadClient.Dispose()
            ' The local list file is removed on every exit path, including the early Exit Sub
            ' calls.
            File.Delete(Form1.Form1Instance.txtBaseDir.Text & strIndexFilename)
        End Try
    End Sub

    ''' <summary>
    ''' Called through Me.Invoke at the end of StartUpdate to change the button's caption and
    ''' enabled state.
    ''' </summary>
    Private Sub ChangeButton(ByVal strText As String, ByVal bEnable As Boolean)
        btnButton.Text = strText
        btnButton.Enabled = bEnable
    End Sub

    ' メッセージをテキストボックスの最後に追記する
    Private Sub WriteMessage(ByVal SelectionColor As Color, ByVal strText As String)
        ' Color is set before the text is inserted so the new text takes that color.
        txtLog.SelectionColor = SelectionColor
        txtLog.SelectedText = strText
        txtLog.ScrollToCaret()
    End Sub
    Private Sub SetProgressUnit(ByVal iValue As Integer, ByVal iBarStyle As ProgressBarStyle)
        ' The style is set before the value so that switching back from marquee shows the value
        ' given.
        ProgressBarUnit.Style = iBarStyle
        ProgressBarUnit.Value = iValue
    End Sub
    Private Sub SetProgressTotal(ByVal iValue As Integer)
        ProgressBarTotal.Value = iValue
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' WM_SYSCOMMAND with SC_CLOSE, which the title-bar close button and Alt+F4 send, is
        ' handled like a click on btnButton.
        If m.Msg = &H112 And m.WParam.ToInt32 = &HF060 Then
            If Not btnButton.Enabled Then
                ' ボタンが無効の場合、閉じるボタンも無効にする
                Exit Sub
            ElseIf btnButton.Text = "閉じる" Then
                ' ボタンのキャプションが「閉じる」の時は、閉じるボタンにする
                Me.Close()
            ElseIf btnButton.Text = "キャンセル" Then
                ' ボタンのキャプションが「キャンセル」の時は、ダウンロードを中止する
                btnButton.Enabled = False
                m_iAppStatus = EAPP_STATUS.WAIT_STOP
                Exit Sub
            End If
        End If
        ' This runs for every message, so once a run finishes normally with the box ticked, the
        ' form closes at the next message; cancelled or failed runs stay open. The box is cleared
        ' first, because Close sends WM_CLOSE back through here.
        If cbAutoClose.Checked And m_iAppStatus = EAPP_STATUS.NORMAL_FINISH Then
            cbAutoClose.Checked = False
            Me.Close()
        End If

        ' Close requests not handled above reach the base handler only when the button is enabled
        ' with an unrecognised caption.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' The caption sets the mode: "閉じる" closes the form and "キャンセル" asks the worker to stop.
    ''' Disabling the button prevents a second request.
    ''' </summary>
    Private Sub btnButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnButton.Click
        If btnButton.Text = "閉じる" Then
            ' ボタンのキャプションが「閉じる」の時は、閉じるボタンにする
            Me.Close()
        ElseIf btnButton.Text = "キャンセル" Then
            ' ボタンのキャプションが「キャンセル」の時は、ダウンロードを中止する
            btnButton.Enabled = False
            m_iAppStatus = EAPP_STATUS.WAIT_STOP
        End If
    End Sub

    Private Sub downloadClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        ' Runs off the UI thread, so the file bar is updated through Me.Invoke.
        Me.Invoke(m_objSetProgressUnit, New Object() {e.ProgressPercentage, ProgressBarStyle.Continuous})
    End Sub

    Private Sub downloadClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        ' Once a stop has been requested, results are not logged and the download counts as
        ' failed, so the list file's wait loop ends.
        If Not m_iAppStatus = EAPP_STATUS.DOWNLOAD Then
            m_iDownLoadStatus = EDOWNLOAD_STATUS.ERROREND
            Exit Sub
        End If
        ' An error or a cancellation sets ERROREND, which makes GetFile skip the file, or the
        ' whole server for the list file.
        If Not e.Error Is Nothing Then
            Me.Invoke(m_objWriteMessage, New Object() {Color.Red, " - ERROR(" & e.Error.Message & ")" & vbCrLf})
            m_iDownLoadStatus = EDOWNLOAD_STATUS.ERROREND
            Exit Sub
        ElseIf e.Cancelled Then
            Me.Invoke(m_objWriteMessage, New Object() {Color.Red, " - CANCEL" & vbCrLf})
            m_iDownLoadStatus = EDOWNLOAD_STATUS.ERROREND
            Exit Sub
        End If
        Me.Invoke(m_objWriteMessage, New Object() {Color.Blue, " - OK" & vbCrLf})
        ' WAIT tells the polling loop in GetFile that the download succeeded.
        m_iDownLoadStatus = EDOWNLOAD_STATUS.WAIT
    End Sub

#Region "enum定数"
    ''' <summary>
    ''' NORMAL_FINISH and ERROR_FINISH are final, DOWNLOAD is set while the worker runs, and
    ''' WAIT_STOP is set by the UI and polled by the worker.
    ''' </summary>
    Private Enum EAPP_STATUS
        NORMAL_FINISH
        ERROR_FINISH
        DOWNLOAD
        WAIT_STOP
    End Enum
    Private Enum EDOWNLOAD_STATUS
        WAIT
        DOWNLOAD
        ERROREND
    End Enum
#End Region

#Region "デリゲート定義"
    ''' <summary>
    ''' These delegate types exist so the worker thread can pass the UI methods to Me.Invoke.
    ''' </summary>
    Private Delegate Sub ChangeButtonDelegate(ByVal strText As String, ByVal bEnable As Boolean)
    Private Delegate Sub WriteMessageDelegate(ByVal SelectionColor As Color, ByVal strText As String)
    Private Delegate Sub SetProgressUnitDelegate(ByVal iValue As Integer, ByVal iBarStyle As ProgressBarStyle)
    Private Delegate Sub SetProgressTotalDelegate(ByVal iValue As Integer)
#End Region

End Class
