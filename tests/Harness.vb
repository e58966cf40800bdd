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
