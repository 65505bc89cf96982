Imports System.IO

''' <summary>
''' Each test drives Form1 and its Form2 run on the shared UI thread, with an Answerer replying to
''' the message boxes, then checks the texts, the log and the files that result.
''' </summary>
Public Class DownloadTests

    ''' <summary>The sample data that the start command serves.</summary>
    Private Shared ReadOnly SampleSites As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/sites"))
    ''' <summary>
    ''' TF2(0) and TF2(1) give the two servers' ListUrl values, under which WriteList puts the lists
    ''' that the stub serves.
    ''' </summary>
    Private Shared ReadOnly TF2 As New ServerConfig(GAME.TF2)

    ''' <summary>Presses DOWNLOAD on Team Fortress 2 with game as the install folder, served from site.</summary>
    Private Shared Sub Download(ByVal site As String, ByVal game As String)
        ' The stub comes up first, then the saved folders with only TF2's set, then the form. The
        ' caller's Answerer must already be running to answer what the press asks.
        WithSite(site, Sub() WithSettings(game, "", "", Sub() WithForm1(Sub(f) f.btnUpdate.PerformClick())))
    End Sub

    Private Shared Function CountOf(ByVal text As String, ByVal part As String) As Integer
        ' Splitting yields one piece more than the separator occurs: "x - SKIP y - SKIP" gives
        ' three pieces, so the count is 2.
        Return text.Split({part}, StringSplitOptions.None).Length - 1
    End Function

    <Fact>
    Public Sub StartAsksOnlyWhenTheToolSiteHasANewerVersionAndNoGoesOn()
        Dim site As String = NewFolder()
        Dim versionFile As String = Path.Combine(site, "toolsite.example/BuriBuriDownLoader/version_info.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(versionFile))
        File.WriteAllText(versionFile, GetType(Form1).Assembly.GetName().Version.ToString())
        Using user As New Answerer(DialogResult.No)
            WithSite(site, Sub()
                               WithForm1(Sub(f) Assert.Empty(user.Texts))
                               File.WriteAllText(versionFile, "9.9.9.9")
                               WithForm1(Sub(f) Assert.Equal("Team Fortress 2", f.selGame.Text))
                           End Sub)
            Assert.Equal({"最新バージョン9.9.9.9がダウンロードできます。ダウンロードサイトへ移動しますか？"}, user.Texts)
        End Using
    End Sub

    ''' <summary>
    ''' An empty folder and then a missing one each bring only a message. Log stays Nothing because
    ''' no Form2 run reached its finished button.
    ''' </summary>
    <Fact>
    Public Sub DownloadWithoutAnExistingFolderOnlySaysSo()
        Using user As New Answerer()
            WithSettings("", "", "", Sub() WithForm1(Sub(f)
                                                         f.btnUpdate.PerformClick()
                                                         f.txtBaseDir.Text = "/no/such/folder"
                                                         f.btnUpdate.PerformClick()
                                                     End Sub))
            Assert.Equal({"インストールフォルダを入力してください。", "/no/such/folder が見つかりません。"}, user.Texts)
            Assert.Null(user.Log)
        End Using
    End Sub

    ''' <summary>
    ''' Yes answers the only question, the one about creating tf\maps; the expected message joins
    ''' game and \tf\maps with backslashes.
    ''' </summary>
    <Fact>
    Public Sub DownloadFetchesEachCheckedServersFilesAndASecondRunSkipsThem()
        Dim game As String = NewFolder()
        Using user As New Answerer(DialogResult.Yes)
            Download(SampleSites, game)
            Assert.Equal({"フォルダ " & game & "\tf\maps は存在しません。作成してもよろしいですか？"}, user.Texts)
            Assert.Contains("アップデート完了", user.Log)
            Assert.Equal(100, user.TotalProgress)
        End Using
        For Each name As String In {"readme_tf2_01.txt", "tf/maps/tf2_01_a.bsp", "tf/maps/tf2_01_b.bsp", "readme_tf2_03.txt", "tf/maps/tf2_03_a.bsp", "tf/maps/tf2_03_b.bsp"}
            Assert.True(File.Exists(Path.Combine(game, name)), name)
        Next
        ' The extracted content must match the sample text, and no .7z of that name may be left.
        Assert.Equal("sample map tf2_03" & vbLf, File.ReadAllText(Path.Combine(game, "tf/maps/tf2_03_b.bsp")))
        Assert.False(File.Exists(Path.Combine(game, "tf/maps/tf2_03_b.bsp.7z")))

        ' The archives are gone by now: their extracted names count as done.
        Using user As New Answerer()
            Download(SampleSites, game)
            ' There is one skip per file checked above, and nothing is asked.
            Assert.Equal(6, CountOf(user.Log, " - SKIP"))
        End Using
    End Sub

    ''' <summary>
    ''' Downloads the sample data into a game folder that has tf\maps already, so that nothing is
    ''' asked, while whileRunning acts on Form2 during the run.
    ''' </summary>
    Private Shared Function DownloadSamples(ByVal whileRunning As Action(Of Form2)) As Answerer
        ' An existing tf/maps removes the folder question. Returning inside Using disposes the
        ' Answerer and stops its timer, but what it recorded can still be read.
        Dim game As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(game, "tf/maps"))
        Using user As New Answerer()
            user.WhileRunning = whileRunning
            Download(SampleSites, game)
            Return user
        End Using
    End Function

    <Fact>
    Public Sub CancelStopsTheRunSkipsTheOtherServersAndKeepsTheWindowOpen()
        ' At each look this ticks the close box, and it presses the button once the log shows 取得中
        ' - OK. ClosedByButton proves the window was still open at a later look despite the tick,
        ' because the Answerer presses only on its second look after the run has ended.
        Dim user As Answerer = DownloadSamples(Sub(f2)
                                                   f2.cbAutoClose.Checked = True
                                                   If f2.txtLog.Text.Contains("取得中 - OK") Then f2.btnButton.PerformClick()
                                               End Sub)
        Assert.Contains("処理を中断しました。", user.Log)
        Assert.DoesNotContain("DraraTix TF2 Bot", user.Log)
        Assert.DoesNotContain("アップデート完了", user.Log)
        Assert.True(user.ClosedByButton)
    End Sub

    <Fact>
    Public Sub CancelWhileAListIsFetchedEndsTheRun()
        Dim site As String = NewFolder(), game As String = NewFolder()
        ' new/1.txt sits under a folder missing from the game folder and is never written to the
        ' site; server 1's 2.txt is written there.
        WriteList(site, TF2(0).ListUrl, "2010/05/01" & vbTab & "new/1.txt")
        File.WriteAllText(Path.Combine(WriteList(site, TF2(1).ListUrl, "2010/05/01" & vbTab & "2.txt"), "2.txt"), "2")
        Dim pressed As Boolean = False
        ' The question about new\ holds the run, so the press comes as the second list is fetched at the latest.
        Using user As New Answerer(DialogResult.Cancel)
            user.WhileRunning = Sub(f2)
                                    ' The flag keeps the TextChanged handler from being added
                                    ' again at every look.
                                    If pressed Then Return
                                    pressed = True
                                    AddHandler f2.txtLog.TextChanged, Sub() If f2.txtLog.Text.EndsWith("取得中") Then f2.btnButton.PerformClick()
                                End Sub
            Download(site, game)
            Assert.Contains("取得中このサーバーからの処理をスキップします", user.Log)
        End Using
        ' Because 2.txt never arrives, the press ended the whole run and not only server 0's part.
        Assert.False(File.Exists(Path.Combine(game, "2.txt")))
    End Sub

    <Fact>
    Public Sub ArchiveThatCannotBeExtractedIsKeptAndTheListGoesOn()
        Dim site As String = NewFolder(), game As String = NewFolder()
        ' The archive line comes first, so good.txt arriving shows the list going on after the
        ' extraction error.
        Dim folder As String = WriteList(site, TF2(0).ListUrl, "2010/05/01" & vbTab & "bad.bsp.zip", "2010/05/01" & vbTab & "good.txt")
        File.WriteAllText(Path.Combine(folder, "bad.bsp.zip"), "not an archive")
        File.WriteAllText(Path.Combine(folder, "good.txt"), "good")
        WriteList(site, TF2(1).ListUrl)
        Using user As New Answerer()
            Download(site, game)
            Assert.Contains("圧縮ファイルを解凍中 - ERROR(", user.Log)
        End Using
        Assert.True(File.Exists(Path.Combine(game, "bad.bsp.zip")))
        Assert.True(File.Exists(Path.Combine(game, "good.txt")))
    End Sub

    <Fact>
    Public Sub TickedBoxClosesTheWindowAfterARunThatFinishedNormally()
        ' ClosedByButton stays False because, after a finished run, the window is gone before the
        ' Answerer's next look once the paint for the ticked box has been sent.
        Dim user As Answerer = DownloadSamples(Sub(f2) f2.cbAutoClose.Checked = True)
        Assert.Contains("アップデート完了", user.Log)
        Assert.False(user.ClosedByButton)
    End Sub

    <Fact>
    Public Sub LineThatClimbsOutOrHasNoTabEndsOnlyThatServersList()
        ' The game folder lies inside site, so ../outside.txt would land at site/outside.txt.
        ' Server 0's list stops at the climbing path and server 1's stops at "no tab" after
        ' good.txt, which gives two format errors.
        Dim site As String = NewFolder(), game As String = Directory.CreateDirectory(Path.Combine(site, "game")).FullName
        WriteList(site, TF2(0).ListUrl, "2010/05/01" & vbTab & "../outside.txt")
        File.WriteAllText(Path.Combine(WriteList(site, TF2(1).ListUrl, "2010/05/01" & vbTab & "good.txt", "no tab"), "good.txt"), "good")
        Using user As New Answerer()
            Download(site, game)
            Assert.Equal(2, CountOf(user.Log, " - ERROR(ファイルリストの形式が不正です。)"))
        End Using
        Assert.True(File.Exists(Path.Combine(game, "good.txt")))
        Assert.False(File.Exists(Path.Combine(game, "../outside.txt")))
    End Sub

    ''' <summary>
    ''' No answers the question about a and Yes the one about b. Only two questions come, so the No
    ''' also covers a/2.txt.
    ''' </summary>
    <Fact>
    Public Sub NoToTheFolderQuestionSkipsThatFoldersLaterLines()
        Dim site As String = NewFolder(), game As String = NewFolder()
        Dim folder As String = WriteList(site, TF2(0).ListUrl, "2010/05/01" & vbTab & "a/1.txt", "2010/05/01" & vbTab & "a/2.txt", "2010/05/01" & vbTab & "b/3.txt")
        For Each name As String In {"a/1.txt", "a/2.txt", "b/3.txt"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(folder, name)))
            File.WriteAllText(Path.Combine(folder, name), name)
        Next
        WriteList(site, TF2(1).ListUrl)
        Using user As New Answerer(DialogResult.No, DialogResult.Yes)
            Download(site, game)
            Assert.Equal(2, user.Texts.Count)
            Assert.Contains(game & "\b ", user.Texts(1))
        End Using
        Assert.False(Directory.Exists(Path.Combine(game, "a")))
        Assert.True(File.Exists(Path.Combine(game, "b/3.txt")))
    End Sub

End Class
