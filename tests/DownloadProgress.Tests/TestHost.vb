Imports System.Net
Imports System.Text
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Serves the named files on 127.0.0.1 to the form under test, with a length or chunked, and
''' notes, while each body is half sent, which files the folder holds. Its folder is the test's
''' output folder, where Form1 reads settings.ini and version.dat and writes what it downloads.
''' </summary>
Friend Class UpdateServer
    Implements IDisposable

    Public Shared ReadOnly Folder As String = Application.StartupPath
    Public ReadOnly Url As String
    Public ReadOnly Files As New Dictionary(Of String, String)
    Public ReadOnly Seen As New List(Of String)
    Public Chunked As Boolean
    Private ReadOnly Listener As New HttpListener

    Public Sub New(ByVal settings As String, ByVal localVersion As String)
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Listener.Prefixes.Add(Url)
        Listener.Start()
        Dim serving As New Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
        For Each name In Directory.GetFiles(Folder, "*.txt*")
            File.Delete(name)
        Next
        File.WriteAllText(Folder & "/settings.ini", settings.Replace("URL", Url))
        File.WriteAllText(Folder & "/version.dat", "[Versionlist]" & vbCrLf & "Version=" & localVersion & vbCrLf)
        Environment.CurrentDirectory = Folder
    End Sub

    Public Function Log() As String
        Return File.ReadAllText(Folder & "/log.txt")
    End Function

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext
            Try
                context = Listener.GetContext()
            Catch
                Return
            End Try
            Dim name = context.Request.Url.AbsolutePath.TrimStart("/"c)
            Try
                If Files.ContainsKey(name) Then
                    Dim body = Encoding.UTF8.GetBytes(Files(name))
                    If Chunked Then context.Response.SendChunked = True Else context.Response.ContentLength64 = body.Length
                    context.Response.OutputStream.Write(body, 0, 1)
                    context.Response.OutputStream.Flush()
                    Thread.Sleep(200)
                    SyncLock Seen
                        Seen.AddRange(Directory.GetFiles(Folder).Select(AddressOf Path.GetFileName))
                    End SyncLock
                    context.Response.OutputStream.Write(body, 1, body.Length - 1)
                Else
                    context.Response.StatusCode = 404
                End If
                context.Response.Close()
            Catch ' the test is over and has closed the listener
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub
End Class

''' <summary>Answers every message box that opens while it runs, and keeps each one's text.</summary>
Friend Class MessageBoxAnswer
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly Answer As DialogResult
    Private WithEvents Ticker As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}

    Public Sub New(ByVal answer As DialogResult)
        Me.Answer = answer
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not TypeOf box Is DownloadProgress.Form1 Then
                ' Mono's message box keeps its text in this field.
                Texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                box.DialogResult = Answer
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
