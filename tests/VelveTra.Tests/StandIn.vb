Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Starts the database stand-in (stubs/BrivoRixRemoteConnection) on a free port for one test, and stops it at Dispose.
''' Its log, one line per call, is kept in Log.
''' </summary>
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Url and FeedbackUrl share one port, under the paths /BrivoRixRemoteConnection.asmx and
    ''' /CustomerService/.
    ''' </summary>
    Public ReadOnly Url As String
    Public ReadOnly FeedbackUrl As String
    ''' <summary>
    ''' A new temp folder for each instance, passed to the process, which writes received feedback
    ''' there.
    ''' </summary>
    Public ReadOnly FeedbackFolder As String
    Private ReadOnly mobjProcess As Process
    Private ReadOnly mobjLog As New StringBuilder

    Public Sub New()
        ' Port 0 lets the system choose a free port, which is read and released for the child
        ' process to bind.
        Dim lobjListener As New TcpListener(IPAddress.Loopback, 0)
        lobjListener.Start()
        Dim lintPort As Integer = CType(lobjListener.LocalEndpoint, IPEndPoint).Port
        lobjListener.Stop()

        Url = "http://localhost:" & lintPort & "/BrivoRixRemoteConnection.asmx"
        FeedbackUrl = "http://localhost:" & lintPort & "/CustomerService/"
        FeedbackFolder = Path.Combine(Path.GetTempPath(), "feedback-" & Guid.NewGuid.ToString("N"))

        Dim lstrExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrivoRixRemoteConnection.exe")
        ' Starts BrivoRixRemoteConnection.exe from the test output folder under mono, with the
        ' port and the feedback folder as arguments.
        Dim lobjStart As New ProcessStartInfo("mono", """" & lstrExe & """ " & lintPort & " """ & FeedbackFolder & """")
        lobjStart.UseShellExecute = False
        ' Standard output is redirected so each line the process prints lands in mobjLog, where
        ' tests search it for the calls made.
        lobjStart.RedirectStandardOutput = True
        mobjProcess = New Process With {.StartInfo = lobjStart}
        AddHandler mobjProcess.OutputDataReceived, Sub(sender, e)
                                                       SyncLock mobjLog
                                                           ' e.Data is Nothing when the stream ends, so only
                                                           ' real lines are appended.
                                                           If e.Data IsNot Nothing Then mobjLog.AppendLine(e.Data)
                                                       End SyncLock
                                                   End Sub
        mobjProcess.Start()
        ' BeginOutputReadLine must follow Start; before it, no OutputDataReceived events arrive.
        mobjProcess.BeginOutputReadLine()

        ' Polls every 50 ms for up to 20 seconds until the process prints "listening on". It
        ' throws with the log so far if the process exits first or the time runs out.
        Dim ldtmUntil As Date = Now.AddSeconds(20)
        While Not Log.Contains("listening on")
            If Now > ldtmUntil OrElse mobjProcess.HasExited Then Throw New Exception("The stand-in did not start: " & Log)
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public ReadOnly Property Log As String
        Get
            SyncLock mobjLog
                ' Reading under the same lock as the output handler avoids reading the builder
                ' while a line is being appended.
                Return mobjLog.ToString
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Kill runs only while the process is alive, so a test's own Stop followed by Dispose's Stop
    ''' is harmless. WaitForExit waits until the process has ended.
    ''' </summary>
    Public Sub [Stop]()
        If Not mobjProcess.HasExited Then mobjProcess.Kill()
        mobjProcess.WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    ''' <summary>A job input file under VelveTra/jobs, found from the test's output folder upwards.</summary>
    Public Shared Function JobFile(ByVal tstrName As String) As String
        Dim lstrFolder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the output folder until one contains TALLENEX.slnx, then returns that
        ' folder's VelveTra/jobs/<name>.
        While Not File.Exists(Path.Combine(lstrFolder, "TALLENEX.slnx"))
            ' The trailing separator is trimmed first. For a path ending in "/", GetDirectoryName
            ' would otherwise return the same folder and the walk would never climb.
            lstrFolder = Path.GetDirectoryName(lstrFolder.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(lstrFolder, "VelveTra", "jobs", tstrName)
    End Function

    Public Shared Function ReadDataSet(ByVal tstrName As String) As DataSet
        Dim lobjDataSet As New DataSet
        ' ReadXml infers the tables and columns from the file's own elements, so column values
        ' come back as strings unless the file carries a schema.
        lobjDataSet.ReadXml(JobFile(tstrName))
        Return lobjDataSet
    End Function

End Class
