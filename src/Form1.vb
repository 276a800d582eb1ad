' Times SQL Server connections being opened and closed, optionally running a query each time, and
' writes each measurement to a text box and to a log file under the user's local application data
' folder. Form1_Load builds the log folder path into strPath, which Esegui uses to save the log
' and the open-log button passes to Explorer. The three test buttons call Esegui in three modes:
' connect and disconnect only, open-query-close on every pass using edQuery, or one connection
' kept open across all passes using edQuery2. Each event handler catches exceptions and shows them
' in a message box.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Environment
Imports System.Data.Common

Public Class Form1
    Dim strPath As String = "c:\"

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            strPath = GetFolderPath(SpecialFolder.LocalApplicationData)
            If Not Directory.Exists(strPath & "\SOLNONEX Informatica") Then Directory.CreateDirectory(strPath & "\SOLNONEX Informatica")
            If Not Directory.Exists(strPath & "\SOLNONEX Informatica\TestConnessioni") Then Directory.CreateDirectory(strPath & "\SOLNONEX Informatica\TestConnessioni")
            ' The subfolder suffix is appended only after both folders exist, so a successful load
            ' leaves strPath pointing at a folder that exists.
            strPath &= "\SOLNONEX Informatica\TestConnessioni"
            Me.Top = 0
            Me.Left = 0
            Me.Height = Screen.PrimaryScreen.WorkingArea.Height
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        Try
            Me.Esegui()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    Private Sub cmdTest1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest1.Click
        Try
            Me.Esegui(True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub
    Private Sub cmdTest2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest2.Click
        Try
            Me.Esegui(False, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub
    Private Sub cmdOpenLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenLog.Click
        Try
            ' Quoting the path keeps spaces in folder names from splitting Explorer's argument.
            Process.Start("explorer", """" & strPath & """")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
        End Try
    End Sub

    ''' <summary>
    ''' Callers pass at most one flag as True; if both were True, the command text would come from
    ''' edQuery while the connection would stay open as in bQuery2 mode.
    ''' </summary>
    Public Sub Esegui(Optional ByVal bQuery As Boolean = False, Optional ByVal bQuery2 As Boolean = False)
        Dim provFact As DbProviderFactory = Nothing
        Dim cn As DbConnection = Nothing
        Dim cm As DbCommand = Nothing
        Dim da As DbDataAdapter = Nothing
        Dim dt As DataTable

        'non creiamo connessione. usiamo questo modo per creare connessione in modo che sia indipendente dal provider
        provFact = DbProviderFactories.GetFactory("System.Data.SqlClient")
        cn = provFact.CreateConnection
        cm = provFact.CreateCommand
        da = provFact.CreateDataAdapter()

        cn.ConnectionString = edConn.Text.Trim

        ' Values are overwritten on every pass, so each log line reports only that pass.
        Dim timeop, timeclose, timequery As Double
        timeop = 0
        timeclose = 0
        timequery = 0

        ' d1 is taken before the open, d2 after the open, d3 after the fill and d4 after the
        ' close.
        Dim d1, d2, d3, d4 As Date
        Dim sAssembly As String = ""

        Try
            Me.Cursor = Cursors.WaitCursor
            Dim p As System.Reflection.Assembly

            ' Takes the assembly of the connection type the factory actually created, so the log
            ' records which SqlClient file and runtime were loaded.
            p = System.Reflection.Assembly.GetAssembly(cn.GetType())
            sAssembly = "File: " & p.Location & vbCrLf & "Versione NET: " & p.ImageRuntimeVersion & vbCrLf & "Versione file: " & p.FullName
            ' Assigning here replaces the previous run's log rather than appending to it.
            edLog.Text = Date.Now.ToString("HH:mm:ss:ffff") & ": Assembly System.Data.SqlClient.SqlConnection " & vbCrLf & sAssembly & vbCrLf & vbCrLf & "Test avviato con stringa SQL: " & edConn.Text & vbCrLf & vbCrLf
            If bQuery = True Then
                edLog.Text = edLog.Text & "Query: '" & edQuery.Text & "'" & vbCrLf & vbCrLf
            End If
            If bQuery2 = True Then
                edLog.Text = edLog.Text & "Query: '" & edQuery2.Text & "'" & vbCrLf & vbCrLf
            End If
            Dim nFor As Integer
            ' Ten passes; in bQuery2 mode, passes 0 and 9 are the only ones that open and close
            ' the connection.
            For nFor = 0 To 9
                If bQuery = True Or bQuery2 = True Then
                    If bQuery = True Then
                        cm.CommandText = edQuery.Text
                    Else
                        cm.CommandText = edQuery2.Text
                    End If

                    da.SelectCommand = cm
                    ' A fresh table on each pass keeps Fill from appending rows to the previous
                    ' pass's results.
                    dt = New DataTable
                End If
                d1 = Date.Now
                If (bQuery2 = True) Then ' La connessione viene aperta solo una volta e viene lasciata aperta
                    If (nFor = 0) Then
                        cn.Open()
                    End If
                Else
                    cn.Open()
                End If
                d2 = Date.Now
                If bQuery = True Or bQuery2 = True Then
                    ' The connection is already open here, so the adapter runs the query on it
                    ' without opening a new one.
                    cm.Connection = cn
                    da.Fill(dt)
                    d3 = Date.Now
                End If

                If (bQuery2 = True) Then
                    If (nFor = 9) Then ' La connessione viene chiusa solo alla fine del ciclo
                        cn.Close()
                    End If
                Else
                    cn.Close()
                End If
                d4 = Date.Now
                If bQuery = True Then
                    ' Example: d1=0 ms, d2=40, d3=55, d4=57 gives timeop 40, timequery 15,
                    ' timeclose 2.
                    timeop = d2.Subtract(d1).TotalMilliseconds
                    timequery = d3.Subtract(d2).TotalMilliseconds
                    timeclose = d4.Subtract(d3).TotalMilliseconds
                Else
                    If (bQuery2 = True) Then
                        ' In this mode the open is timed only on the first pass and the close only
                        ' on the last; d3 is set on every pass, so d4 minus d3 on pass 9 measures
                        ' just the close.
                        If (nFor = 0) Then
                            timeop = d2.Subtract(d1).TotalMilliseconds
                        End If
                        timequery = d3.Subtract(d2).TotalMilliseconds
                        If (nFor = 9) Then
                            timeclose = d4.Subtract(d3).TotalMilliseconds
                        End If
                    Else
                        timeop = d2.Subtract(d1).TotalMilliseconds
                        ' Without a query, d3 is never set, so the close is measured from d2.
                        timeclose = d4.Subtract(d2).TotalMilliseconds
                    End If
                End If
                ' In bQuery2 mode, passes 1 to 8 log only the query time.
                If (bQuery2 = True) Then
                    If (nFor = 0) Then
                        edLog.Text = edLog.Text & "Connesso in " & timeop.ToString & " millisecondi " & vbCrLf
                    End If
                Else
                    edLog.Text = edLog.Text & "Connesso in " & timeop.ToString & " millisecondi - disconnesso in " & timeclose.ToString & " millisecondi"
                End If
                If bQuery = True Or bQuery2 = True Then
                    edLog.Text = edLog.Text & " - tempo query in millisec.: " & timequery.ToString
                End If
                If (bQuery2 = True) Then
                    If (nFor = 9) Then
                        edLog.Text = edLog.Text & vbCrLf & "Disconnesso in " & timeclose.ToString & " millisecondi " & vbCrLf
                    End If
                End If
                edLog.Text = edLog.Text & vbCrLf
                ' The loop runs on the UI thread, so without these calls the text box would not
                ' redraw until all ten passes finished.
                Me.Refresh()
                Application.DoEvents()
            Next
            edLog.Text = edLog.Text & vbCrLf & "Test ultimato"
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Messaggio da TestConnessionNet")
            edLog.Text = edLog.Text & vbCrLf & "Errore: " & ex.Message
        Finally
            Me.Cursor = Cursors.Default
            cn.Close() ' an error skips the close in the loop; closing a closed connection does nothing
            Try
                ' The file is opened with False, which overwrites the previous log; because this
                ' runs in Finally, a run that failed still saves its partial log including the
                ' error.
                Dim t As New StreamWriter(strPath & "\TestConnessioniNet.log", False)
                t.Write(edLog.Text)
                t.Flush()
                t.Close()
                ' The note is appended after the write, so it appears only in the text box and
                ' only when saving succeeded; the empty Catch silently skips it otherwise.
                edLog.Text = edLog.Text & vbCrLf & vbCrLf & "Il risultato del test è stato salvato anche in '" & strPath & "\TestConnessioniNet.log'"
            Catch
            End Try
        End Try
    End Sub

End Class
