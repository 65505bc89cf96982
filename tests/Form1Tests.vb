''' <summary>
''' Checks Form1 from the user's side: its start state, what choosing another game brings, how a
''' typed install folder is stored per game, the server menu, the tool-site link, ServerConfig
''' lookups and the order in which the install folder is sought. Each test shows the form on the
''' shared UI thread through WithForm1. WithSettings and WithRegistry put the saved folders and
''' registry values back afterwards, so no test sees another's changes. Where Mono does not raise an
''' event, the protected method behind it is invoked through reflection.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' This is the uninstall entry whose InstallLocation the TF2 folder is expected to come from
    ''' when no folder is saved.
    ''' </summary>
    Private Const TF2_KEY As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Steam App 440"
    ''' <summary>
    ''' The open command is a quoted exe path followed by "%1"; the exe's folder, with a trailing
    ''' backslash, is expected as the install folder.
    ''' </summary>
    Private Const L4D_KEY As String = "SOFTWARE\Classes\Applications\left4dead.exe\shell\open\command"

    ''' <summary>
    ''' The boxes come in GroupBox1's control order, which the name assertions depend on.
    ''' </summary>
    Private Shared Function ServerBoxes(ByVal f As Form1) As CheckBox()
        Return f.GroupBox1.Controls.OfType(Of CheckBox)().ToArray()
    End Function

    <Fact>
    Public Sub StartOffersTheThreeGamesWithTeamFortress2Chosen()
        WithForm1(Sub(f)
                      Assert.Equal({"Team Fortress 2", "Left 4 Dead", "Left 4 Dead 2"}, f.selGame.Items.Cast(Of String)())
                      Assert.Equal("Team Fortress 2", f.selGame.Text)
                      Assert.Equal("Team Fortress 2", Form1.SelectedGame)
                      Assert.Same(f, Form1.Form1Instance)
                  End Sub)
    End Sub

    ''' <summary>
    ''' TF2 shows two checked server boxes. Left 4 Dead brings another picture of 120 by 60 and one
    ''' box, and Left 4 Dead 2, with nothing saved, shows an empty folder.
    ''' </summary>
    <Fact>
    Public Sub ChoosingAGameShowsItsPictureServersAndFolder()
        WithSettings("/games/tf2", "/games/l4d", "",
            Sub() WithForm1(Sub(f)
                                Dim boxes() As CheckBox = ServerBoxes(f)
                                Assert.Equal({"DraraTixTF2", "DraraTixTF2Bot"}, boxes.Select(Function(cb) cb.Name))
                                Assert.True(boxes.All(Function(cb) cb.Checked))
                                Assert.Equal("/games/tf2", f.txtBaseDir.Text)

                                Dim tf2Picture As Image = f.PictureBox1.Image
                                f.selGame.SelectedIndex = 1
                                Assert.NotSame(tf2Picture, f.PictureBox1.Image)
                                Assert.Equal(New Size(120, 60), f.PictureBox1.Image.Size)
                                Assert.Equal({"DraraTixL4D"}, ServerBoxes(f).Select(Function(cb) cb.Name))
                                Assert.Equal("/games/l4d", f.txtBaseDir.Text)
                                Assert.Equal("Left 4 Dead", Form1.SelectedGame)

                                f.selGame.SelectedIndex = 2
                                Assert.Equal({"L4D2DrariVex"}, ServerBoxes(f).Select(Function(cb) cb.Name))
                                Assert.Equal("", f.txtBaseDir.Text)
                            End Sub))
    End Sub

    <Fact>
    Public Sub TypedFolderIsSavedForThatGameOnlyAndComesBack()
        WithSettings("", "", "",
            Sub() WithForm1(Sub(f)
                                ' Focus is moved off the box and messages are pumped before the
                                ' setting is read. Save and then Reload make the check see the
                                ' stored value, not only the one in memory.
                                f.txtBaseDir.Focus()
                                f.txtBaseDir.Text = "/games/tf2"
                                f.selGame.Focus()
                                Application.DoEvents()

                                My.MySettings.Default.Save()
                                My.MySettings.Default.Reload()
                                Assert.Equal("/games/tf2", My.MySettings.Default.TF2BaseDir)
                                Assert.Equal("", My.MySettings.Default.L4DBaseDir)

                                f.selGame.SelectedIndex = 1
                                Assert.Equal("", f.txtBaseDir.Text)
                                f.selGame.SelectedIndex = 0
                                Assert.Equal("/games/tf2", f.txtBaseDir.Text)
                            End Sub))
    End Sub

    <Fact>
    Public Sub ServerMenuCopiesTheAddressAndIsDisabledWhereThereIsNone()
        WithForm1(Sub(f)
                      Dim menu As ContextMenuStrip = ServerBoxes(f)(0).ContextMenuStrip
                      ' The first item is expected to put the first TF2 server's address and port
                      ' on the clipboard. For Left 4 Dead both items are disabled.
                      menu.Show(ServerBoxes(f)(0), New Point(5, 5))
                      menu.Items(0).Select()
                      ' What a mouse click does: PerformClick does not raise ItemClicked under Mono.
                      GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                          .Invoke(menu, {New ToolStripItemClickedEventArgs(menu.Items(0))})
                      Assert.Equal("203.0.113.10:27015", Clipboard.GetText())
                      menu.Close()

                      f.selGame.SelectedIndex = 1
                      menu = ServerBoxes(f)(0).ContextMenuStrip
                      Assert.False(menu.Items(0).Enabled)
                      Assert.False(menu.Items(1).Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ToolSiteLinkHandsTheSiteToProcessStart()
        WithForm1(Sub(f)
                      ' Mono's Process.Start can't open a URL here and throws: that the click gets there is what shows.
                      Dim click As Reflection.MethodInfo = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                      ' OnClick is reached by reflection, so its exception arrives wrapped in
                      ' TargetInvocationException.
                      Dim ex As Exception = Assert.Throws(Of Reflection.TargetInvocationException)(Function() click.Invoke(f.lbNoob93Link, {EventArgs.Empty}))
                      Assert.IsType(Of ComponentModel.Win32Exception)(ex.InnerException)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ServerConfigHasNoServersForAnUnknownGameAndNothingForAnUnknownName()
        ' GAME.KF yields an empty ServerConfig, and an unknown server name yields Nothing rather
        ' than an exception.
        Assert.Equal(0, New ServerConfig(GAME.KF).Count)
        Dim tf2 As New ServerConfig(GAME.TF2)
        Assert.Null(tf2("NoSuchServer"))
    End Sub

    <Fact>
    Public Sub InstallFolderComesFromTheSettingBeforeTheRegistry()
        WithRegistry(TF2_KEY, "InstallLocation", "C:\Games\Team Fortress 2",
            Sub() WithRegistry(L4D_KEY, "", """C:\Games\Left 4 Dead\left4dead.exe"" ""%1""",
                Sub() WithSettings("/saved/tf2", "", "",
                    Sub() WithForm1(Sub(f)
                                        Assert.Equal("/saved/tf2", f.txtBaseDir.Text)
                                        ' Clearing the TF2 setting makes the switch back fall
                                        ' through to the registry's InstallLocation, which comes
                                        ' back with a backslash added.
                                        My.MySettings.Default.TF2BaseDir = ""
                                        f.selGame.SelectedIndex = 1
                                        Assert.Equal("C:\Games\Left 4 Dead\", f.txtBaseDir.Text)
                                        f.selGame.SelectedIndex = 0
                                        Assert.Equal("C:\Games\Team Fortress 2\", f.txtBaseDir.Text)
                                    End Sub))))
    End Sub

End Class
