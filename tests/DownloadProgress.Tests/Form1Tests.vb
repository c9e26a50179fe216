''' <summary>
''' Drives the update form end to end against a local UpdateServer. Each test has the server write
''' settings.ini and a local version.dat into the output folder, publishes an update list and its
''' files, and then calls Run. Run shows the form, clicks Check for Update and gathers the text of
''' each message box the MessageBoxAnswer timer answered. The assertions then read the downloaded
''' ".new" files, the log, version.dat and the form's controls. Tests run one at a time because they
''' share that folder and the current directory.
''' </summary>
Public Class Form1Tests
    ''' <summary>
    ''' The server swaps "URL" for its own address when it writes settings.ini, and each test
    ''' replaces "RENAME"; downloads are saved under their listed name plus ".new".
    ''' </summary>
    Private Const Settings As String = "[server]" & vbCrLf & "ip=URL" & vbCrLf & "update=update.dat" & vbCrLf &
        "[settings]" & vbCrLf & "renameuntildownloaded=RENAME" & vbCrLf & "prefix=.new" & vbCrLf

    ''' <summary>
    ''' Puts the latest version and its note under [Versionlist], then the given FILE entries, one
    ''' per line, under [UPDATELIST].
    ''' </summary>
    Private Shared Function UpdateList(ByVal version As String, ByVal files As String) As String
        Return "[Versionlist]" & vbCrLf & "Version=" & version & vbCrLf & "updateinformation=Fixes" & vbCrLf &
            "[UPDATELIST]" & vbCrLf & files
    End Function

    ''' <summary>Starts the form and, unless the start ended it, clicks Check for Update.</summary>
    Private Shared Function Run(ByVal answer As DialogResult, ByRef messages As List(Of String)) As DownloadProgress.Form1
        ' The answering timer starts before Show, so boxes raised during start-up are answered as
        ' well as those raised during the update.
        Using boxes As New MessageBoxAnswer(answer)
            Dim form As New DownloadProgress.Form1
            form.Show()
            ' A start that finds no usable address hides the form, and then the click is skipped.
            If form.Visible Then form.cmdStart.PerformClick()
            Application.DoEvents() ' takes the quit that the update's Application.Exit leaves behind
            messages = boxes.Texts
            Return form
        End Using
    End Function

    <Fact>
    Public Sub Start_WithoutIp_SaysSoAndEnds()
        ' These settings have no ip line, so there is no address to download from.
        Using server As New UpdateServer("[server]" & vbCrLf & "update=update.dat" & vbCrLf, "1.0.0")
            Dim messages As List(Of String)
            Dim form = Run(DialogResult.OK, messages)

            Assert.Equal({"Cannot continue no valid URI\URL provided."}, messages)
            Assert.False(form.Visible)
        End Using
    End Sub

    <Theory>
    <InlineData("YES", False, False)>
    <InlineData("NO", False, False)>
    <InlineData("YES", True, False)>
    <InlineData("YES", False, True)>
    Public Sub CheckForUpdate_OneVersionBehind_DownloadsTheListAndRecordsTheVersion(ByVal rename As String, ByVal chunked As Boolean, ByVal startedElsewhere As Boolean)
        ' Local 1.0.0 against 1.0.1 on the server is one version behind, so only the FILE entries
        ' are fetched and FILE-UPDATE1's c.txt is not.
        Using server As New UpdateServer(Settings.Replace("RENAME", rename), "1.0.0")
            server.Chunked = chunked
            ' This stale a.txt.new must be overwritten by the download.
            File.WriteAllText(UpdateServer.Folder & "/a.txt.new", "installed")
            ' Moving the current directory away checks that the form still reads and writes in the
            ' output folder.
            If startedElsewhere Then Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "elsewhere")).FullName
            server.Files("update.dat") = UpdateList("1.0.1", "FILE1=a.txt" & vbCrLf & "FILE2=b.txt" & vbCrLf & "FILE-UPDATE1=c.txt")
            server.Files("a.txt") = "first"
            server.Files("b.txt") = "second"
            Dim messages As List(Of String)
            Dim form = Run(DialogResult.OK, messages)

            Assert.Empty(messages)
            Assert.Equal("first", File.ReadAllText(UpdateServer.Folder & "/a.txt.new"))
            Assert.Equal("second", File.ReadAllText(UpdateServer.Folder & "/b.txt.new"))
            Assert.False(File.Exists(UpdateServer.Folder & "/c.txt.new"))
            Assert.False(File.Exists(UpdateServer.Folder & "/update.dat"))
            Assert.Empty(Directory.GetFiles(UpdateServer.Folder, "Downloading_*"))
            ' The server lists the folder while each body is half sent, so with renaming on, a.txt
            ' is first seen as Downloading_a.txt.new, and no such name remains at the end.
            Assert.Equal(rename = "YES", server.Seen.Contains("Downloading_a.txt.new"))
            Assert.Equal("Fixes", form.MOTD.Text)
            Assert.Equal("Update Completed Successfully.", form.StatusLabel.Text)
            Dim log = server.Log()
            For Each name In {"update.dat", "a.txt", "b.txt"}
                Assert.Contains("Downloading " & name & "...", log)
                Assert.Contains("Downloaded " & name & "...", log)
            Next
            Dim version As New Module1.INIFileClass
            version.LoadFromFile(UpdateServer.Folder & "/version.dat")
            Assert.Equal("1.0.1", version.Find("Versionlist", "Version"))
            Assert.NotEqual("", version.Find("Versionlist", "Lastupdate"))
        End Using
    End Sub

    ''' <summary>
    ''' At 1.0.0 against 1.0.3, the FILE-UPDATE list is taken without a question; at the latest
    ''' version, one question is asked, and answering Yes downloads the FILE list.
    ''' </summary>
    <Theory>
    <InlineData("1.0.0", "1.0.3", "c.txt", 0)>
    <InlineData("1.0.3", "1.0.3", "a.txt", 1)>
    Public Sub CheckForUpdate_ChoosesTheListByHowFarBehind(ByVal local As String, ByVal latest As String, ByVal expected As String, ByVal questions As Integer)
        Using server As New UpdateServer(Settings.Replace("RENAME", "YES"), local)
            server.Files("update.dat") = UpdateList(latest, "FILE1=a.txt" & vbCrLf & "FILE-UPDATE1=c.txt")
            server.Files("a.txt") = "a"
            server.Files("c.txt") = "c"
            Dim messages As List(Of String)
            Run(DialogResult.Yes, messages)

            Assert.Equal(questions, messages.Count)
            ' "?.txt.new" matches both a.txt.new and c.txt.new, so this proves exactly one of the
            ' two lists was fetched.
            Assert.Equal({expected & ".new"}, Directory.GetFiles(UpdateServer.Folder, "?.txt.new").Select(AddressOf Path.GetFileName))
        End Using
    End Sub

    <Fact>
    Public Sub CheckForUpdate_MissingOrOutsideFiles_AreReportedAndKeepTheVersion()
        ' This sits one folder above the output folder, where an escaping "..\" or "../" entry
        ' would land.
        Dim outside = Path.GetDirectoryName(UpdateServer.Folder) & "/outside.txt.new"
        File.Delete(outside)
        Using server As New UpdateServer(Settings.Replace("RENAME", "YES"), "1.0.0")
            ' gone.txt is never served and gets a 404, while both outside entries try to leave the
            ' folder.
            server.Files("update.dat") = UpdateList("1.0.1", "FILE1=gone.txt" & vbCrLf & "FILE2=..\outside.txt" & vbCrLf & "FILE3=../outside.txt")
            server.Files("outside.txt") = "escaped"
            Dim messages As List(Of String)
            Dim form = Run(DialogResult.OK, messages)

            Assert.Equal(4, messages.Count)
            ' Splitting at the marker gives one more piece than it has occurrences, so this counts
            ' three logged entries, one for each bad file.
            Assert.Equal(3, Split(server.Log(), "ERRROR ").Length - 1)
            Assert.Contains("ERROR The update was not completed", server.Log())
            Assert.True(form.cmdStart.Enabled)
            ' version.dat stays exactly as the server wrote it, so a failed update keeps the old
            ' version.
            Assert.Equal({"[Versionlist]", "Version=1.0.0"}, File.ReadAllLines(UpdateServer.Folder & "/version.dat"))
            Assert.False(File.Exists(outside))
            Assert.Empty(Directory.GetFiles(UpdateServer.Folder, "*outside*"))
            Assert.False(File.Exists(UpdateServer.Folder & "/gone.txt.new"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckForUpdate_UnreadableLocalVersion_IsReportedAndCanBeTriedAgain()
        ' "one" cannot be read as a version, so the check stops after a single message, downloads
        ' nothing and leaves the button enabled.
        Using server As New UpdateServer(Settings.Replace("RENAME", "YES"), "one")
            server.Files("update.dat") = UpdateList("1.0.1", "FILE1=a.txt")
            server.Files("a.txt") = "a"
            Dim messages As List(Of String)
            Dim form = Run(DialogResult.OK, messages)

            Assert.Equal(1, messages.Count)
            Assert.True(form.cmdStart.Enabled)
            Assert.False(File.Exists(UpdateServer.Folder & "/a.txt.new"))
        End Using
    End Sub
End Class
