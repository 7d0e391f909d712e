Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' The real Form1, shown under Xvfb; the local data folder is a fresh temporary one, and the SQL
' Server stand-in of stubs/ listens on a free port.
Public Class Form1Tests
    Private Shared ReadOnly LogFolder As String
    Private Shared ReadOnly StandIn As String

    Shared Sub New()
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", data)
        LogFolder = Path.Combine(data, "SytaVan", "TestConnessioni")
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        StandIn = "Server=localhost," & CType(listener.LocalEndpoint, IPEndPoint).Port & ";Database=PROVA;UID=sa;pwd=;Connect Timeout=5;"
        Dim server As New Thread(Sub() SqlServer.SqlServerStandIn.Serve(listener))
        server.IsBackground = True
        server.Start()
    End Sub

    <Fact>
    Public Sub StartOpensWindowAndMakesLogFolder()
        Using form As New TestConnessioniNet.Form1()
            form.Show()
            Assert.True(Directory.Exists(LogFolder))
            Assert.StartsWith("Questo programma", form.Controls("Label1").Text)
        End Using
    End Sub

    <Theory>
    <InlineData("cmdTest", False)>
    <InlineData("cmdTest1", True)>
    Public Sub TestButtonLogsTenRoundsAndSavesLog(ByVal button As String, ByVal query As Boolean)
        Using form As New TestConnessioniNet.Form1()
            form.Show()
            form.Controls("edConn").Text = StandIn
            Assert.Null(Click(form, button))
            Dim log As String = form.Controls("edLog").Text
            Assert.Equal(10, Regex.Matches(log, "Connesso in .* disconnesso in ").Count)
            Assert.Equal(If(query, 10, 0), Regex.Matches(log, "tempo query").Count)
            Assert.Contains("Test ultimato", log)
            Assert.StartsWith(File.ReadAllText(Path.Combine(LogFolder, "TestConnessioniNet.log")), log)
        End Using
    End Sub

    <Fact>
    Public Sub QueryErrorEndsInMessageBoxAndSavesNoLog()
        Dim logFile As String = Path.Combine(LogFolder, "TestConnessioniNet.log")
        Using form As New TestConnessioniNet.Form1()
            form.Show()
            File.Delete(logFile)
            form.Controls("edConn").Text = StandIn
            form.Controls("edQuery").Text = "SELECT * FROM nessuna"
            Assert.Equal("Messaggio da TestConnessionNet", Click(form, "cmdTest1"))
            Assert.DoesNotContain("Test ultimato", form.Controls("edLog").Text)
            Assert.False(File.Exists(logFile))
        End Using
    End Sub

    <Fact>
    Public Sub OpenLogStartsExplorerWithWholeLogFolder()
        ' A recording explorer, first on the PATH.
        Dim bin As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim received As String = Path.Combine(bin, "received")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "explorer"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & received & ".new"" && mv """ & received & ".new"" """ & received & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "explorer")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Using form As New TestConnessioniNet.Form1()
            form.Show()
            Assert.Null(Click(form, "cmdOpenLog"))
        End Using
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        While Not File.Exists(received) AndAlso DateTime.Now < deadline
            Thread.Sleep(100)
        End While
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\SytaVan\TestConnessioni", File.ReadAllText(received))
    End Sub

    ''' <summary>Clicks the button; returns the caption of the message box that the click showed,
    ''' closed here, or Nothing when it showed none.</summary>
    Private Shared Function Click(ByVal form As Form, ByVal button As String) As String
        Dim caption As String = Nothing
        Using closer As New Windows.Forms.Timer()
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms
                                            If box IsNot form Then caption = box.Text : box.Close() : Exit For
                                        Next
                                    End Sub
            closer.Interval = 200
            closer.Start()
            CType(form.Controls(button), Button).PerformClick()
        End Using
        Return caption
    End Function
End Class
