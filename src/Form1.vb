Imports System.Net, System.IO

Partial Public Class Form1

    ''' <summary>
    ''' Base URL read from settings.ini (server/ip) in Form1_Load; DownloadFile appends each remote
    ''' file name to it.
    ''' </summary>
    Public DownloadURL As String = ""
    ''' <summary>
    ''' Text added to the end of every local file name, after the name rather than before it, so
    ''' "app.dll" with prefix ".new" is saved as "app.dll.new".
    ''' </summary>
    Private Prefix As String = ""
    Private UpdateDatFile As String = ""
    ''' <summary>
    ''' True only when the settings value is "YES" in any letter case; when true, files are written
    ''' under a "Downloading_" name and moved into place once complete.
    ''' </summary>
    Private renameuntildownloaded As Boolean = True

    ''' <summary>
    ''' Entry point that runs the default Form1 instance on the single-threaded apartment thread
    ''' WinForms needs.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    ''' <summary>
    ''' Streams one file into the startup folder in 1000-byte chunks, updating pProgress and
    ''' filesizeLabel as it goes; every exception is logged and shown, and the function returns
    ''' False rather than letting it propagate.
    ''' </summary>
    Function DownloadFile(ByVal sURL As String, ByVal pProgress As ProgressBar, ByVal Filename As String, ByVal Prefix As String, ByVal Rename As Boolean) As Boolean
        Dim Data(999) As Byte
        Dim BytesRead As Integer
        Dim RemoteFile As HttpWebRequest
        Dim RemoteResponse As HttpWebResponse
        Dim LocalFile As FileStream
        Dim RemoteStream As Stream
        Dim tmpfilename As String
        Dim finalfilename As String

        Try
            pProgress.Value = 0
            ' Both the final and the "Downloading_" name must resolve inside the startup folder
            ' and inside the current directory, so a name such as "..\x" raises before any request
            ' is sent.
            If Not IsInsideFolder(Application.StartupPath, Filename & Prefix) _
                OrElse Not IsInsideFolder(Environment.CurrentDirectory, Filename & Prefix) _
                OrElse Not IsInsideFolder(Environment.CurrentDirectory, "Downloading_" & Filename & Prefix) _
                OrElse Not IsInsideFolder(Application.StartupPath, "Downloading_" & Filename & Prefix) Then
                Throw New IOException("Invalid file path: " & Filename)
            End If
            ' Only the part after the last "\" goes into the URL, so "bin\app.dll" requests sURL &
            ' "app.dll" but is saved under StartupPath\bin.
            RemoteFile = WebRequest.Create(sURL & GetFilename(Filename))
            RemoteResponse = CType(RemoteFile.GetResponse(), HttpWebResponse)

            WriteToLog(Application.StartupPath & "\log.txt", "Downloading " & Filename & "...")

            tmpfilename = Filename & Prefix
            finalfilename = tmpfilename
            If Rename = True Then tmpfilename = "Downloading_" & tmpfilename
            ' FileMode.Create truncates any existing file with this name.
            LocalFile = New FileStream(Application.StartupPath & "\" & tmpfilename, FileMode.Create)
            RemoteStream = RemoteFile.GetResponse.GetResponseStream
            ' ContentLength is -1 when the server sends no length, so Max pins the bar at 0; a
            ' length above Integer.MaxValue makes CType throw OverflowException, which lands in
            ' Catch.
            pProgress.Maximum = Math.Max(CType(RemoteResponse.ContentLength, Integer), 0)
            Do
                BytesRead = RemoteStream.Read(Data, 0, Data.Length)
                LocalFile.Write(Data, 0, BytesRead)
                ' Setting Value above Maximum would throw, so the last partial step is clamped;
                ' with no known length every chunk leaves it at 0.
                If pProgress.Value + BytesRead <= pProgress.Maximum Then
                    pProgress.Value += BytesRead
                Else
                    pProgress.Value = pProgress.Maximum
                End If
                ' CType rounds to the nearest even whole number, so 1536 bytes (1.5) shows as
                ' "2kb".
                filesizeLabel.Text = "Downloading " & CType(pProgress.Value / 1024, Integer) & "kb of " & CType(RemoteResponse.ContentLength / 1024, Integer) & "kb"
                ' Lets the form repaint during this synchronous loop; it also lets other queued UI
                ' events run mid-download.
                Application.DoEvents()


            Loop While Not BytesRead = 0
            pProgress.Value = pProgress.Maximum
            RemoteStream.Close()
            LocalFile.Close()
            ' Set before the rename, but a failing Delete or Move still reaches Catch, which
            ' overwrites it with False.
            DownloadFile = True
            WriteToLog(Application.StartupPath & "\log.txt", "Downloaded " & Filename & "...")
            'rename tmpfilename to finalfilename

            If Rename = True Then
                ' File.Move fails if the target exists, so the old copy is removed first;
                ' File.Delete does nothing when the file is absent.
                File.Delete(Application.StartupPath & "\" & finalfilename)
                File.Move(Application.StartupPath & "\" & tmpfilename, Application.StartupPath & "\" & finalfilename)
            End If
        Catch
            ' Either object is still Nothing if the failure happened before it was assigned.
            If Not LocalFile Is Nothing Then LocalFile.Close()
            If Not RemoteResponse Is Nothing Then RemoteResponse.Close()
            WriteToLog(Application.StartupPath & "\log.txt", "ERRROR " & Err.Description & ", " & Err.Number)
            MsgBox(Err.Description)

            DownloadFile = False
        End Try
    End Function

    ''' <summary>
    ''' The base folder gets exactly one trailing separator, so "C:\app" does not accept
    ''' "C:\app2\x"; case is ignored as in Windows paths.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal relativePath As String) As Boolean
        Dim root As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(Path.Combine(root, relativePath))
        Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns the text after the last "\", or the whole string when there is none.
    ''' </summary>
    Private Function GetFilename(ByVal Filename As String)
        Dim temp As Object
        temp = Split(Filename, "\")
        GetFilename = temp(UBound(temp))
    End Function

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        Dim myupdate As Module1.INIFileClass
        Dim version As Module1.INIFileClass
        Dim i As Integer = 1
        Dim currentversion As Integer
        Dim latestversion As Integer
        Dim failed As Boolean = False

        Try

            cmdStart.Enabled = False
            StatusLabel.Text = "Checking for updates  ..."
            Application.DoEvents()
            WriteToLog(Application.StartupPath & "\log.txt", "------------------------------------------------")

            ' The descriptor is fetched without prefix or rename; if that fails DownloadFile has
            ' already reported it, and cmdStart stays disabled.
            If DownloadFile(DownloadURL, pbrPercent, UpdateDatFile, "", False) = True Then
                myupdate = New Module1.INIFileClass
                version = New Module1.INIFileClass
                myupdate.LoadFromFile(Application.StartupPath & "\" & UpdateDatFile)
                ' Deleted immediately, so only the in-memory copy is used afterwards.
                File.Delete(Application.StartupPath & "\" & UpdateDatFile)
                Application.DoEvents()
                version.LoadFromFile(Application.StartupPath & "\version.dat")

                MOTD.Text = myupdate.Find("Versionlist", "updateinformation")
                ' Versions are compared as text; answering No ends the process at once through
                ' End.
                If myupdate.Find("Versionlist", "Version") = version.Find("Versionlist", "Version") Then
                    If MsgBox("You currently have the latest version of Prilanix WebSurfer." & vbCrLf & "You can continue and Update if anything is currupt", vbYesNo, "Current Version") = MsgBoxResult.No Then End
                End If

                ' Dots are stripped and the text converted to Integer, so "1.2.3" becomes 123;
                ' non-numeric text throws and is caught below.
                currentversion = Replace(version.Find("Versionlist", "Version"), ".", "")
                latestversion = Replace(myupdate.Find("Versionlist", "Version"), ".", "")
                ' A gap of more than one uses the FILE-UPDATE list, otherwise the FILE list: 123
                ' to 125 uses FILE-UPDATE, 124 to 125 uses FILE. Each loop counts from 1 and stops
                ' at the first empty value.
                If (latestversion - currentversion) > 1 Then
                    While myupdate.Find("UPDATELIST", "FILE-UPDATE" & i) > ""
                        StatusLabel.Text = "Downloading  " & GetFilename(myupdate.Find("UPDATELIST", "FILE-UPDATE" & i)) & " ..."
                        ' A failure only sets the flag, so the remaining files are still
                        ' attempted.
                        If Not DownloadFile(DownloadURL, pbrPercent, myupdate.Find("UPDATELIST", "FILE-UPDATE" & i), Prefix, renameuntildownloaded) Then failed = True
                        i += 1
                    End While
                Else
                    While myupdate.Find("UPDATELIST", "FILE" & i) > ""
                        StatusLabel.Text = "Downloading  " & GetFilename(myupdate.Find("UPDATELIST", "FILE" & i)) & " ..."
                        If Not DownloadFile(DownloadURL, pbrPercent, myupdate.Find("UPDATELIST", "FILE" & i), Prefix, renameuntildownloaded) Then failed = True
                        i += 1
                    End While
                End If
                ' Throwing here skips the version save below, so version.dat keeps the old
                ' version.
                If failed Then Throw New IOException("The update was not completed: a file could not be downloaded.")
                StatusLabel.Text = "Update Completed Successfully."
                filesizeLabel.Text = ""
                pbrPercent.Value = 0
                ' version.dat is only rewritten after every listed file succeeded, recording the
                ' new version and the current time.
                version.Addvalue("Versionlist", "Version", myupdate.Find("Versionlist", "Version"))
                version.Addvalue("Versionlist", "Lastupdate", Date.Now)
                version.SaveToFile(Application.StartupPath & "\version.dat")
                Application.Exit()
            End If

        Catch
            WriteToLog(Application.StartupPath & "\log.txt", "ERROR " & Err.Description & ", " & Err.Number)
            MsgBox(Err.Description)
            ' Re-enabled only on error, so the user can retry.
            cmdStart.Enabled = True
        End Try

    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myinifile As Module1.INIFileClass
        myinifile = New Module1.INIFileClass
        myinifile.LoadFromFile(Application.StartupPath & "\settings.ini")
        DownloadURL = myinifile.Find("server", "ip")
        UpdateDatFile = myinifile.Find("server", "update")

        If DownloadURL = "" Then
            MsgBox("Cannot continue no valid URI\URL provided.")
            ' Application.Exit does not return early, so the lines below still run.
            Application.Exit()
        End If
        renameuntildownloaded = (UCase(myinifile.Find("settings", "renameuntildownloaded")) = "YES")
        Prefix = myinifile.Find("settings", "prefix")
        Me.Refresh()
        ' Keeps the updater window above other windows.
        Me.TopMost = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Launches the named executable from the startup folder, minimized but focused.
        Shell(Application.StartupPath & "\MyUpdater1.exe", AppWinStyle.MinimizedFocus)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
