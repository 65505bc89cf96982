' Runs a game-file downloader's main window: on load it checks a server for a newer release, then
' fills a game list whose selection change rebuilds a set of server check boxes, swaps the header
' picture and fills the install-folder box. The folder for each game comes from user settings
' first and the registry second; the browse button and leaving the text box write it back per
' game. The update button checks that the folder exists before opening Form2 modally. SelectedGame
' and Form1Instance are shared so other classes can read the current game and reach this form.
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Win32
Imports System.Net

Partial Public Class Form1
    
    Private Const VERSION_INFO_URL As String = "http://toolsite.example/BuriBuriDownLoader/version_info.txt"
    Public Shared Property Form1Instance As Form1
    ''' <summary>
    ''' Read-only to other classes; this form writes it through the _SelectedGame backing field when
    ''' the selection changes.
    ''' </summary>
    Public Shared ReadOnly Property SelectedGame As String
    
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        '最新バージョン確認
        Try
            ' Any download or parse failure, such as a version string that Version cannot parse,
            ' lands in the empty Catch, so startup continues with no prompt.
            Dim server_version As String = ""
            
            Using wc As New WebClient()
                server_version = wc.DownloadString(New Uri(VERSION_INFO_URL))
            End Using
            
            Dim local_version As String = My.Application.Info.Version.ToString()
            If New Version(server_version) > New Version(local_version) Then
                Dim result As DialogResult =  MessageBox.Show( _
    "最新バージョン" & server_version & "がダウンロードできます。ダウンロードサイトへ移動しますか？", _
    "最新バージョンの確認", _
    MessageBoxButtons.YesNo)
                If result = System.Windows.Forms.DialogResult.Yes Then
                    System.Diagnostics.Process.Start("http://toolsite.example/freeware/1216")
                End If
            End If
        Catch ex As Exception
            '通信エラー
        End Try
        
        Try
            ' Set before the list is filled, so the instance is reachable from the first
            ' selection-change event.
            Form1Instance = Me
            
            Me.AcceptButton = btnUpdate
            
            selGame.Items.Add("Team Fortress 2")
            selGame.Items.Add("Left 4 Dead")
            selGame.Items.Add("Left 4 Dead 2")
            
            
            ' Set before SelectedIndex, because the change event raised on the next line rebuilds
            ' the check boxes and fills txtBaseDir.
            _SelectedGame = "Team Fortress 2"
            selGame.SelectedIndex = 0
            
            
        Catch ex As Exception
            MsgBox(ex.Message)
            Me.Close()
        End Try
        
    End Sub
    ''' <summary>
    ''' Returns the stored folder for the game if one was saved; otherwise it reads the registry,
    ''' and returns an empty string when the key is absent or any step throws.
    ''' </summary>
    Private Function GetInstallDir(ByVal strTargetGame As String) As String
        Try
            Dim BaseDirPath As String = ""
            Select Case strTargetGame
                Case "Team Fortress 2"
                    BaseDirPath = My.Settings.TF2BaseDir
                Case "Left 4 Dead"
                    BaseDirPath = My.Settings.L4DBaseDir
                Case "Left 4 Dead 2"
                    BaseDirPath = My.Settings.L4D2BaseDir
            End Select
            If Not String.IsNullOrEmpty(BaseDirPath) Then
                Return BaseDirPath
            End If
            Dim RegPath As String = ""
            Dim regKey As Microsoft.Win32.RegistryKey
            Select Case strTargetGame
                Case "Team Fortress 2"
                    RegPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Steam App 440"
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegPath, False)
                    If regKey Is Nothing Then
                        Return ""
                    End If
                    ' The Steam uninstall entry holds a bare folder, so a trailing backslash is
                    ' added.
                    BaseDirPath = regKey.GetValue("InstallLocation") & "\"
                    regKey.Close()
                Case "Left 4 Dead"
                    RegPath = "SOFTWARE\Classes\Applications\left4dead.exe\shell\open\command"
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegPath, False)
                    If regKey Is Nothing Then
                        Return ""
                    End If
                    BaseDirPath = regKey.GetValue("")
                    ' Drops the first character and the last 19 of the command value; for a
                    ' 50-character value it keeps the 30 characters from index 1. A value shorter
                    ' than 20 characters throws and the Catch returns "".
                    BaseDirPath = BaseDirPath.Substring(1, BaseDirPath.Length - 20)
                    regKey.Close()
                Case "Left 4 Dead 2"
                    RegPath = "SOFTWARE\Classes\Applications\left4dead2.exe\shell\open\command"
                    regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegPath, False)
                    If regKey Is Nothing Then
                        Return ""
                    End If
                    BaseDirPath = regKey.GetValue("")
                    ' Same trimming as above but drops 20 trailing characters, one more than for
                    ' the first game's command value.
                    BaseDirPath = BaseDirPath.Substring(1, BaseDirPath.Length - 21)
                    regKey.Close()
            End Select
            Return BaseDirPath
        Catch ex As Exception
            Return ""
        End Try
    End Function
    
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
        
        If String.IsNullOrEmpty(Me.txtBaseDir.Text) Then
            MsgBox(txtBaseDir.Text & "インストールフォルダを入力してください。")
            Return
        End If
        If Not  Directory.Exists(txtBaseDir.Text) Then
            MsgBox(txtBaseDir.Text & " が見つかりません。")
            Return
        End If
        
        ' Form2 is shown modally, so this handler waits for it to close, then disposes it.
        Dim frm2 As New Form2()
        
        
        frm2.ShowDialog()
        
        frm2.Dispose()
    End Sub
    
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Dim fbd As New FolderBrowserDialog()

        fbd.Description = "対象のゲームがインストールされているフォルダを選択してください。"
      
        If Not String.IsNullOrEmpty(txtBaseDir.Text) Then
            fbd.SelectedPath = txtBaseDir.Text
        End If

        fbd.ShowNewFolderButton = True

        ' The chosen folder is saved under the game named in the combo box text, then shown in
        ' txtBaseDir.
        If (fbd.ShowDialog() = DialogResult.OK) Then
            Select Case selGame.Text
                Case "Team Fortress 2"
                    My.Settings.TF2BaseDir = fbd.SelectedPath
                Case "Left 4 Dead"
                    My.Settings.L4DBaseDir = fbd.SelectedPath
                Case "Left 4 Dead 2"
                    My.Settings.L4D2BaseDir = fbd.SelectedPath
            End Select
            txtBaseDir.Text = fbd.SelectedPath
        End If
        fbd.Dispose()
    End Sub
    
    ''' <summary>
    ''' Saves whatever is typed, including an empty string, under the game held in _SelectedGame
    ''' rather than the combo box text.
    ''' </summary>
    Private Sub txtBaseDir_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtBaseDir.LostFocus
        Select Case _SelectedGame
            Case "Team Fortress 2"
                My.Settings.TF2BaseDir = txtBaseDir.Text
            Case "Left 4 Dead"
                My.Settings.L4DBaseDir = txtBaseDir.Text
            Case "Left 4 Dead 2"
                My.Settings.L4D2BaseDir = txtBaseDir.Text
        End Select
    End Sub
    
    Private Sub selGame_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles selGame.SelectedIndexChanged
        Dim _assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' Removes the previous game's check boxes, and also the designer's CheckBox1.
        ' Clear does not dispose them, so the boxes and their menus are disposed after it.
        Dim oldControls(GroupBox1.Controls.Count - 1) As Control
        ' Controls are copied out before Clear so each one, and its context menu, can still be
        ' disposed afterwards.
        GroupBox1.Controls.CopyTo(oldControls, 0)
        GroupBox1.Controls.Clear()
        For Each Ctrl As Control In oldControls
            If Not Ctrl.ContextMenuStrip Is Nothing Then Ctrl.ContextMenuStrip.Dispose()
            Ctrl.Dispose()
        Next

        Dim _sc As ServerConfig = Nothing

        ' The previous game's picture is released before the next one replaces it.
        If Not PictureBox1.Image Is Nothing Then PictureBox1.Image.Dispose()
        ' Each case records the game, loads its embedded picture and builds the ServerConfig that
        ' supplies the check boxes below.
        Select Case selGame.Text
            Case "Team Fortress 2"
                _SelectedGame = "Team Fortress 2"
                PictureBox1.Image = New Bitmap(_assembly.GetManifestResourceStream("BuriBuriDownLoader.tf2.jpg"))
                _sc = New ServerConfig("Team Fortress 2")
            Case "Left 4 Dead"
                _SelectedGame = "Left 4 Dead"
                PictureBox1.Image = New Bitmap(_assembly.GetManifestResourceStream("BuriBuriDownLoader.l4d.jpg"))
                _sc = New ServerConfig("Left 4 Dead")
            Case "Left 4 Dead 2"
                _SelectedGame = "Left 4 Dead 2"
                PictureBox1.Image = New Bitmap(_assembly.GetManifestResourceStream("BuriBuriDownLoader.l4d2.jpg"))
                _sc = New ServerConfig("Left 4 Dead 2")
        End Select

        ' One check box per ServerConfig entry, all checked, stacked 20 pixels apart; entry 2 sits
        ' at y = 2 * 20 + 15 = 55.
        For i As Integer = 0 To _sc.Count - 1
            Dim cb As New CheckBox()
            cb.Name = _sc(i).Name
            cb.Text = _sc(i).Text
            cb.Size = New Size(300, 20)
            cb.Checked = True
            cb.Location = New Point(10, i * 20 + 15)
            
            Dim contextMenuStrip1 As New ContextMenuStrip()
            Dim MenuItem As New ToolStripMenuItem()
            MenuItem.Text = "IPアドレスをクリップボードにコピー"
            ' The menu item's Tag carries the address for the click handler; with no address the
            ' item is disabled instead.
            If Not String.IsNullOrEmpty(_sc(i).GameServerIP) Then
                MenuItem.Tag = _sc(i).GameServerIP
            Else
                MenuItem.Enabled = False
            End If
            contextMenuStrip1.Items.Add(MenuItem)
            
            MenuItem = New ToolStripMenuItem()
            MenuItem.Text = "GameTrackerを開く"
            If Not String.IsNullOrEmpty(_sc(i).GameTrackerUrl) Then
                MenuItem.Tag = _sc(i).GameTrackerUrl
            Else
                MenuItem.Enabled = False
            End If
            contextMenuStrip1.Items.Add(MenuItem)
            
            
            cb.ContextMenuStrip= contextMenuStrip1
            
            GroupBox1.Controls.Add(cb)
            ' Every menu shares one handler, which tells the two items apart by their text.
            AddHandler contextMenuStrip1.ItemClicked, AddressOf ContextMenuStrip1_ItemClicked
        Next

        ' Runs after the boxes are built, so the folder shown always matches the newly selected
        ' game.
        Me.txtBaseDir.Text = GetInstallDir(Me.selGame.Text)
    End Sub
    
    Private Sub lbNoob93Link_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbNoob93Link.Click
        Diagnostics.Process.Start("http://toolsite.example/")
    End Sub
    
    Public Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)
        Dim cms As ContextMenuStrip = DirectCast(sender, ContextMenuStrip)

        ' Finds the highlighted item and acts on the first one whose text matches an action; the
        ' text must stay identical to the strings set when the menus are built.
        For i As Integer = 0 To  cms.Items.Count - 1
            If cms.Items(i).Selected Then
                Select Case cms.Items(i).Text
                    Case "IPアドレスをクリップボードにコピー"
                        ' The second argument keeps the copied data on the clipboard after the
                        ' program exits.
                        Clipboard.SetDataObject(cms.Items(i).Tag, True)
                        Exit Sub
                    Case "GameTrackerを開く"
                        Diagnostics.Process.Start(cms.Items(i).Tag)
                        Exit Sub
                End Select
            End If
        Next
    End Sub

    
    
End Class
