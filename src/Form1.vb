' Measures how long it takes to open and close a SQL Server connection, optionally timing a query
' as well. Each test repeats the cycle ten times and writes per-cycle timings to the edLog box. At
' the end it saves the box's text to a log file. The form's Load event works out the log folder
' and stores it in strPath, which the test and the open-folder button both read. The two test
' buttons differ only in the flag they pass to Esegui.
Imports System.Data.SqlClient
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Stays "c:\" only if Load fails before the first assignment, so saving the log could then
    ''' target the drive root.
    ''' </summary>
    Dim strPath As String = "c:\"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' strPath gets the subfolder appended only after both directories exist. If creating a
            ' folder throws, strPath stays at the bare application-data path.
            strPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
            If Not Directory.Exists(strPath + "\SytaVan") Then
                Directory.CreateDirectory(strPath + "\SytaVan")
            End If
            If Not Directory.Exists(strPath + "\SytaVan\TestConnessioni") Then
                Directory.CreateDirectory(strPath + "\SytaVan\TestConnessioni")
            End If
            strPath = strPath + "\SytaVan\TestConnessioni"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        Try
            ' False times only Open and Close, with no query.
            Esegui(False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    Private Sub cmdTest1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest1.Click
        Try
            Esegui(True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    Private Sub cmdOpenLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenLog.Click
        Try
            ' The path is wrapped in quotes so a folder name containing spaces reaches explorer as
            ' one argument.
            System.Diagnostics.Process.Start("explorer", """" + strPath + """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    ''' <summary>
    ''' Any failure stops the remaining cycles and skips saving the log. Finally still closes the
    ''' connection.
    ''' </summary>
    Sub Esegui(ByVal bQuery As Boolean)
        Dim conn As New SqlClient.SqlConnection
        ' One connection object is reused for all ten cycles. Trimming removes stray spaces typed
        ' around the string.
        conn.ConnectionString = edConn.Text.Trim
        Dim tsc As TimeSpan
        Dim nOpen, nClose, nQuery As Double
        nOpen = 0
        nClose = 0
        Dim tOpen, tFill, tClose, tStart As New DateTime
        Dim strLog As String = ""
        Dim objStream As StreamWriter
        Dim cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim dApt As System.Data.SqlClient.SqlDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        Try
            Dim a As Reflection.Assembly = Reflection.Assembly.GetAssembly(conn.GetType)
            strLog = "File: " + a.Location + vbCrLf + "Versione NET: " + a.ImageRuntimeVersion + vbCrLf + "Versione file: " + a.FullName
            edLog.Text = DateTime.Now.ToString("HH:mm:ss:ffff") & ": Assembly System.Data.SqlClient.SqlConnection " & vbCrLf & strLog & vbCrLf & vbCrLf & "Test avviato con stringa SQL: " & edConn.Text & vbCrLf & vbCrLf
            If bQuery Then
                edLog.Text = edLog.Text + "Query: '" + edQuery.Text + "'" + vbCrLf & vbCrLf
            End If
            For x As Integer = 0 To 9

                If bQuery Then
                    ' A new command, adapter and table are built each cycle, so every Fill loads
                    ' into an empty table.
                    cmd = New SqlClient.SqlCommand(edQuery.Text)
                    dApt = New SqlClient.SqlDataAdapter(cmd)
                    dt = New DataTable
                End If

                tStart = DateTime.Now
                conn.Open()
                tOpen = DateTime.Now
                If bQuery Then
                    ' The command is created without a connection and gets one only after Open
                    ' succeeds.
                    cmd.Connection = conn
                    dApt.Fill(dt)
                    tFill = DateTime.Now
                End If

                conn.Close()
                tClose = DateTime.Now
                ' Example: tStart .000, tOpen .120, tFill .450, tClose .460 gives open 120, query
                ' 330 and close 10. Without a query, close is measured from tOpen instead.
                tsc = tOpen.Subtract(tStart)
                nOpen = tsc.TotalMilliseconds
                If bQuery Then
                    tsc = tFill.Subtract(tOpen)
                    nQuery = tsc.TotalMilliseconds
                    tsc = tClose.Subtract(tFill)
                    nClose = tsc.TotalMilliseconds
                Else
                    tsc = tClose.Subtract(tOpen)
                    nClose = tsc.TotalMilliseconds
                End If
                With edLog
                    .Text = .Text + "Connesso in " + nOpen.ToString + " millisecondi - disconnesso in " + nClose.ToString + " millisecondi"
                    If bQuery Then
                        .Text = .Text + " - tempo query in millisec.: " + nQuery.ToString
                    End If
                    .Text = .Text + vbCrLf
                End With
                ' Repaints the form and pumps messages so each timing line appears while the loop
                ' is still running.
                Me.Refresh()
                Application.DoEvents()
            Next
            edLog.Text = edLog.Text + vbCrLf + "Test ultimato"
            ' False overwrites any earlier log rather than appending. The file receives the whole
            ' box, including the assembly header.
            objStream = New StreamWriter(strPath + "\TestConnessioniNet.log", False)
            objStream.Write(edLog.Text)
            objStream.Flush()
            objStream.Close()
            edLog.Text = edLog.Text + vbCrLf + "Il risultato del test è stato salvato anche in '" + strPath + "\TestConnessioniNet.log'"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        Finally
            conn.Close()
        End Try
    End Sub
End Class
