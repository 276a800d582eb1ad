Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

' Each test shows Form1 as the program does and presses its buttons, against the SQL Server stand-in.
Public Class Form1Tests
    Private Shared ReadOnly dataHome As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private Shared ReadOnly logFolder As String = Path.Combine(dataHome, "SOLNONEX Informatica", "TestConnessioni")
    Private Shared ReadOnly port As Integer = New SqlServer.TdsServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")).Start(0)

    Shared Sub New()
        ' Form1_Load asks for the local application data folder: point it at a folder of the tests' own.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
    End Sub

    Private Shared Function Press(ByVal button As String, Optional ByVal query As String = "SELECT top 1 * FROM testmag", Optional ByVal settings As String = "") As String
        Using form As New Form1
            form.Show()
            form.Controls("edConn").Text = "Server=127.0.0.1," & port & ";Database=PROVA;UID=sa;pwd=;Connect Timeout=30;" & settings
            form.Controls("edQuery").Text = query
            form.Controls("edQuery2").Text = query
            CType(form.Controls(button), Button).PerformClick()
            Return form.Controls("edLog").Text
        End Using
    End Function

    ''' <summary>MsgBox is modal: a timer closes the message box that an error opens.</summary>
    Private Shared Function CloseMessageBoxes() As Timer
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If TypeOf open IsNot Form1 Then open.Close() : Exit For
                                    Next
                                End Sub
        closer.Start()
        Return closer
    End Function

    Private Shared Function Count(ByVal text As String, ByVal pattern As String) As Integer
        Return Regex.Matches(text, pattern).Count
    End Function

    <Fact>
    Public Sub StartShowsTheFormAndMakesTheLogFolder()
        Using form As New Form1
            form.Show()
            Assert.True(Directory.Exists(logFolder))
            Assert.Equal(0, form.Top)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectAndDisconnectTenTimesIsLoggedAndSaved()
        Dim log As String = Press("cmdTest")
        Assert.Equal(10, Count(log, "Connesso in [\d.,]+ millisecondi - disconnesso in [\d.,]+ millisecondi\r\n"))
        Dim saved As String = File.ReadAllText(Path.Combine(logFolder, "TestConnessioniNet.log"))
        Assert.EndsWith("Test ultimato", saved)
        Assert.StartsWith(saved, log)
    End Sub

    <Fact>
    Public Sub ConnectQueryDisconnectTenTimesLogsEachQueryTime()
        Dim log As String = Press("cmdTest1")
        Assert.Equal(10, Count(log, "Connesso in [\d.,]+ millisecondi - disconnesso in [\d.,]+ millisecondi - tempo query in millisec\.: [\d.,]+\r\n"))
        Assert.Contains("Test ultimato", log)
    End Sub

    <Fact>
    Public Sub OneConnectionTenQueriesLogsOneOpenAndOneClose()
        Dim log As String = Press("cmdTest2")
        Assert.Equal(1, Count(log, "Connesso in"))
        Assert.Equal(10, Count(log, "tempo query in millisec\.: [\d.,]+"))
        Assert.Equal(1, Count(log, "Disconnesso in [\d.,]+ millisecondi"))
        Assert.Contains("Test ultimato", log)
    End Sub

    <Fact>
    Public Sub QueryOnAMissingTableEndsInTheErrorLineAndIsSaved()
        Dim log As String
        ' With a pool of one, the next run can open only if the failed run closed its connection.
        Dim onePool As String = "Max Pool Size=1;Connect Timeout=3;"
        Using closer As Timer = CloseMessageBoxes()
            log = Press("cmdTest1", "SELECT * FROM nosuch", onePool)
            Assert.Contains("Errore: Invalid object name 'nosuch'.", File.ReadAllText(Path.Combine(logFolder, "TestConnessioniNet.log")))
            Assert.Contains("Test ultimato", Press("cmdTest", settings:=onePool))
        End Using
        Assert.Contains("Errore: Invalid object name 'nosuch'.", log)
        Assert.DoesNotContain("Test ultimato", log)
    End Sub

    <Fact>
    Public Sub OpenLogHandsTheLogFolderWholeToExplorer()
        ' An explorer of the test's own, first on PATH, writes down the argument it is given.
        Dim bin As String = Directory.CreateDirectory(Path.Combine(dataHome, "bin")).FullName
        Dim received As String = Path.Combine(bin, "received")
        File.WriteAllText(Path.Combine(bin, "explorer"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & received & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "explorer") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Using closer As Timer = CloseMessageBoxes()
            Press("cmdOpenLog")
        End Using
        For wait As Integer = 1 To 50
            If File.Exists(received) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(dataHome & "\SOLNONEX Informatica\TestConnessioni", File.ReadAllText(received))
    End Sub
End Class
