' Stand-in for SerialPort.DataReceived, which Mono's SerialPort never raises.
' Runs InPort.exe (its path the first argument; the rest are passed on) in this process, after
' starting a background thread that watches InPort's port, the module property
' In_Port.CommRoutines.sPort. When the port is open and more bytes wait in it than after the last
' look (a new arrival), the thread raises the port's DataReceived event as .NET does: on that
' worker thread, once per arrival, through Mono's internal SerialPort.OnDataReceived and
' SerialDataReceivedEventArgs(SerialData). Handlers need not read the bytes, so the count is
' taken again after they return; a new port object starts the count afresh. An exception from a
' handler is printed to standard error and the watch goes on.
' InPort's libraries are found beside InPort.exe, but System.Resources.Extensions (for its form
' resources) must be in this program's folder, so the project references it too.
' Run with the pty shim, e.g. LD_PRELOAD=./libptyshim.so mono InPortLauncher.exe InPort.exe
Module Launcher
    <STAThread>
    Sub Main(args As String())
        Dim app = Assembly.LoadFrom(args(0))
        Dim port = app.GetType("In_Port.CommRoutines").GetProperty("sPort", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        Dim watcher As New Thread(Sub() Watch(port)) With {.IsBackground = True}
        watcher.Start()
        Dim entry = app.EntryPoint
        entry.Invoke(Nothing, If(entry.GetParameters().Length = 0, Nothing, New Object() {args.Skip(1).ToArray()}))
    End Sub

    Sub Watch(portProperty As PropertyInfo)
        Dim raise = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.Instance Or BindingFlags.NonPublic,
                                                  Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim newArgs = GetType(SerialDataReceivedEventArgs).GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic,
                                                                         Nothing, {GetType(SerialData)}, Nothing)
        Dim last As SerialPort = Nothing, seen = 0
        Do
            Thread.Sleep(20)
            Dim sp = CType(portProperty.GetValue(Nothing), SerialPort)
            If sp IsNot last Then last = sp : seen = 0
            Try
                If sp Is Nothing OrElse Not sp.IsOpen Then
                    seen = 0
                Else
                    Dim n = sp.BytesToRead
                    If n > seen Then
                        Try
                            raise.Invoke(sp, {newArgs.Invoke({SerialData.Chars})})
                        Catch ex As TargetInvocationException
                            Console.Error.WriteLine(ex.InnerException)
                        End Try
                        n = sp.BytesToRead
                    End If
                    seen = n
                End If
            Catch ex As Exception
                seen = 0 ' the port was closed between the look and the count
            End Try
        Loop
    End Sub
End Module
