Imports System.Diagnostics
Imports System.Windows.Forms
Imports In_Port

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a scratch working directory holding "Storage Card\DB_Inport2.sdf" built
''' from the schema, as the start script builds it, and an answer to each message box.
''' </summary>
Friend Module Harness
    Friend ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "inport-tests-" & Process.GetCurrentProcess().Id)
    Friend ReadOnly Messages As New List(Of String)
    Friend Answer As DialogResult = DialogResult.Yes
    Private WithEvents boxWatch As Timer

    Friend Sub FreshDatabase()
        DataRoutines.connClose()
        Directory.CreateDirectory(Path.Combine(WorkDir, "Storage Card"))
        Directory.SetCurrentDirectory(WorkDir)
        Dim db As String = Path.Combine(WorkDir, "Storage Card", "DB_Inport2.sdf")
        File.Delete(db)
        Dim info As New ProcessStartInfo("sqlite3", """" & db & """") With {.UseShellExecute = False, .RedirectStandardInput = True}
        Using p As Process = Process.Start(info)
            p.StandardInput.Write(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DB_Inport2.sql")))
            p.StandardInput.Close()
            p.WaitForExit()
        End Using
        DataRoutines.connOpen()
        Messages.Clear()
        Answer = DialogResult.Yes
        If boxWatch Is Nothing Then
            boxWatch = New Timer With {.Interval = 50}
            boxWatch.Start()
        End If
    End Sub

    ' Mono's message box is a form of its own: its text is noted and it is answered with Answer.
    Private Sub boxWatch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles boxWatch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Answer
            End If
        Next
    End Sub

    Friend Function Query(ByVal sql As String) As Object
        Dim dr As System.Data.SqlServerCe.SqlCeDataReader = DataRoutines.readData(sql)
        dr.Read()
        Query = dr(0)
        dr.Close()
    End Function

    ' Lets the form's queued work run.
    Friend Sub Settle(Optional ByVal ms As Integer = 300)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module

''' <summary>
''' A socat pseudo-terminal pair in the working directory: COM8 for the program, FAR for the
''' probe's end, which the test plays.
''' </summary>
Friend Class ProbeLink
    Implements IDisposable
    Private ReadOnly socat As Process
    Friend ReadOnly Far As FileStream
    ' The answers go through a stream of their own: a short write on Far would send what Far has
    ' read along with it.
    Private ReadOnly FarOut As FileStream

    Friend Sub New()
        ' A killed socat leaves its links behind.
        File.Delete(Path.Combine(WorkDir, "COM8"))
        File.Delete(Path.Combine(WorkDir, "FAR"))
        Dim info As New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM8 pty,raw,echo=0,link=FAR") With {.UseShellExecute = False, .WorkingDirectory = WorkDir}
        socat = Process.Start(info)
        Do Until File.Exists(Path.Combine(WorkDir, "COM8")) AndAlso File.Exists(Path.Combine(WorkDir, "FAR"))
            Threading.Thread.Sleep(10)
        Loop
        Far = New FileStream(Path.Combine(WorkDir, "FAR"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        FarOut = New FileStream(Path.Combine(WorkDir, "FAR"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
    End Sub

    ' What the program sent, up to its carriage return.
    Friend Function Command() As String
        Dim s As String = ""
        Dim b As Integer = Far.ReadByte()
        Do Until b = 13
            s &= Chr(b)
            b = Far.ReadByte()
        Loop
        Return s
    End Function

    ' The probe answers; the port raises DataReceived once the bytes are in, as .NET does.
    Friend Sub Answer(ByVal frame As Byte())
        Dim waiting As Integer = CommRoutines.sPort.BytesToRead
        FarOut.Write(frame, 0, frame.Length)
        FarOut.Flush()
        Do Until CommRoutines.sPort.BytesToRead >= waiting + frame.Length
            Threading.Thread.Sleep(10)
        Loop
        Dim args As Object = Activator.CreateInstance(GetType(IO.Ports.SerialDataReceivedEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {IO.Ports.SerialData.Chars}, Nothing)
        GetType(IO.Ports.SerialPort).GetMethod("OnDataReceived", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(IO.Ports.SerialDataReceivedEventArgs)}, Nothing).Invoke(CommRoutines.sPort, {args})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommRoutines.closeComms()
        Far.Dispose()
        FarOut.Dispose()
        socat.Kill()
        socat.WaitForExit()
    End Sub
End Class
