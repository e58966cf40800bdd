Imports System.Diagnostics
Imports System.Threading
Imports CfPort = CFSerialClass.SerialIO.SerialPort

' The serial library's class, driven through the coredll stand-in on a socat pseudo-terminal
' pair: the class opens "COM8:", which is the near end linked as COM8 in a scratch working
' directory; the test plays the device on the far end, linked as FAR.
' They change the working directory, so they run alone.
<CollectionDefinition("SerialPort", DisableParallelization:=True)>
Public Class SerialPortCollection
End Class

''' <summary>
''' Belonging to the non-parallel collection keeps these tests from running while another test has
''' changed the working directory.
''' </summary>
<Collection("SerialPort")>
Public Class SerialPortTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a new instance of this class and therefore its own scratch directory, so
    ''' links left by one run cannot clash with another.
    ''' </summary>
    Private ReadOnly scratch As String = Path.Combine(Path.GetTempPath(), "serialtests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The directory is captured when the field is initialised, before the constructor changes it,
    ''' so Dispose can restore it.
    ''' </summary>
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly socat As Process
    Private ReadOnly far As FileStream
    Private ReadOnly port As New CfPort()

    Public Sub New()
        Directory.CreateDirectory(scratch)
        ' With the working directory set to scratch, the port's device name resolves to the COM8
        ' link made here.
        Environment.CurrentDirectory = scratch
        ' Both ends are raw with echo off, so bytes pass through unchanged and nothing written
        ' comes back to its sender.
        Dim info As New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM8 pty,raw,echo=0,link=FAR")
        info.WorkingDirectory = scratch
        info.UseShellExecute = False
        socat = Process.Start(info)
        ' socat makes the links asynchronously, so the constructor waits up to 5 seconds for both
        ' to appear.
        Assert.True(WaitUntil(Function() File.Exists("COM8") AndAlso File.Exists("FAR")), "socat made no pty pair")
        ' A buffer size of 1 turns off FileStream buffering, so writes reach the pty at once and
        ' reads do not wait to fill a buffer.
        far = New FileStream(Path.Combine(scratch, "FAR"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        port.CommPort = 8
        port.BitRate = 57600
    End Sub

    ''' <summary>
    ''' The port is closed before socat is stopped, and the working directory is restored before the
    ''' scratch directory is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        port.Dispose()
        socat.Kill()
        socat.WaitForExit()
        far.Dispose()
        Environment.CurrentDirectory = oldDir
        Directory.Delete(scratch, True)
    End Sub

    ''' <summary>
    ''' The condition is polled every 10 ms, and False is returned once more than ms milliseconds
    ''' have passed.
    ''' </summary>
    Private Shared Function WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim watch = Stopwatch.StartNew()
        While Not condition()
            If watch.ElapsedMilliseconds > ms Then Return False
            Thread.Sleep(10)
        End While
        Return True
    End Function

    Private Sub SendFromFar(ByVal bytes As Byte())
        far.Write(bytes, 0, bytes.Length)
        far.Flush()
    End Sub

    ''' <summary>
    ''' A read on the pty blocks until data arrives, so it runs on a task bounded to 5 seconds, and
    ''' it loops because one Read can return fewer bytes than asked for.
    ''' </summary>
    Private Function ReadAtFar(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim got = 0
        Dim reader = Tasks.Task.Run(Sub()
                                        While got < count
                                            got += far.Read(buffer, got, count - got)
                                        End While
                                    End Sub)
        Assert.True(reader.Wait(5000), "the far end got " & got & " of " & count & " bytes")
        Return buffer
    End Function

    <Fact>
    Public Sub Open_AppliesTheSettingsToTheDevice()
        port.BitRate = 9600
        port.Parity = "O"
        port.StopBits = 2
        ' The settings are made before the port opens and are checked on the device afterwards.
        port.PortOpen = True

        Assert.True(port.PortOpen)
        ' A pseudo-terminal keeps the speed, odd parity and two stop bits (it forces 8 data bits
        ' and drops the parity enable, so those are not looked at).
        Dim stty = Process.Start(New ProcessStartInfo("stty", "-F COM8 -a") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = scratch})
        ' Splitting on spaces, semicolons and line feeds leaves whole stty words, so the flags are
        ' matched exactly.
        Dim words = stty.StandardOutput.ReadToEnd().Split(" "c, ";"c, ControlChars.Lf)
        stty.WaitForExit()
        Assert.Contains("9600", words)
        Assert.Contains("parodd", words)
        Assert.Contains("cstopb", words)
    End Sub

    <Fact>
    Public Sub Output_SendsTextAndBytes()
        port.PortOpen = True

        port.Output("D" & vbCr)
        port.Output(New Byte() {0, &H80, &HFF})

        ' The text and the bytes leave in call order as one stream of 5 bytes.
        Assert.Equal(New Byte() {Asc("D"), 13, 0, &H80, &HFF}, ReadAtFar(5))
    End Sub

    <Fact>
    Public Sub Receive_BuffersBytesUntilInputStringOrInputArrayTakesThem()
        port.PortOpen = True

        SendFromFar(Text.Encoding.ASCII.GetBytes("R1234"))
        Assert.True(WaitUntil(Function() port.InBufferCount = 5))
        Assert.Equal("R1234", port.InputString())
        ' InputString empties the buffer.
        Assert.Equal(0, port.InBufferCount)

        SendFromFar(New Byte() {0, &H80, &HFF})
        Assert.True(WaitUntil(Function() port.InBufferCount = 3))
        Assert.Equal(New Byte() {0, &H80, &HFF}, port.InputArray())
        ' Once the buffer is empty, InputArray returns Nothing rather than an empty array.
        Assert.Null(port.InputArray())

        ' Bytes still buffered when the port closes can be taken after.
        SendFromFar(New Byte() {7})
        Assert.True(WaitUntil(Function() port.InBufferCount = 1))
        port.PortOpen = False
        Assert.Equal(New Byte() {7}, port.InputArray())
    End Sub

    <Fact>
    Public Sub OnComm_IsRaisedWhenBytesArrive()
        Dim raised As New ManualResetEventSlim(False)
        AddHandler port.OnComm, Sub() raised.Set()
        ' The handler is attached and the event enabled before the port opens, so the first byte
        ' to arrive raises it.
        port.EnableOnComm = True
        port.PortOpen = True

        SendFromFar(New Byte() {&H52})

        Assert.True(raised.Wait(5000))
    End Sub

    <Fact>
    Public Sub Close_ReleasesTheDevice()
        port.PortOpen = True
        ' CommID is the open file descriptor, which appears under /proc/self/fd only while it is
        ' open.
        Dim descriptor = "/proc/self/fd/" & port.CommID
        Assert.True(File.Exists(descriptor))

        port.PortOpen = False

        Assert.False(port.PortOpen)
        Assert.False(File.Exists(descriptor))
    End Sub

    <Theory>
    <InlineData("even", "E")>
    <InlineData("o", "O")>
    <InlineData("Mark", "M")>
    <InlineData("space", "S")>
    <InlineData("N", "N")>
    Public Sub Parity_IsTakenFromTheFirstLetterInAnyCase(ByVal given As String, ByVal expected As String)
        port.Parity = given

        Assert.Equal(expected, port.Parity)
    End Sub

    <Theory>
    <InlineData("BitRate", 12345, "Invalid serial port speed.")>
    <InlineData("DataBits", 9, "Invalid number of data bits.")>
    <InlineData("StopBits", 3, "Invalid number of stop bits.")>
    <InlineData("Parity", "X", "Invalid parity.")>
    <InlineData("Parity", "", "Invalid parity.")>
    Public Sub InvalidSettings_ThrowTheClassMessage(ByVal setting As String, ByVal value As Object, ByVal message As String)
        ' CallByName sets the named property by its name, and Assert.Throws only passes when the
        ' thrown type is exactly System.Exception.
        Dim e = Assert.Throws(Of Exception)(Sub() CallByName(port, setting, CallType.Let, value))

        Assert.Equal(message, e.Message)
    End Sub

    <Fact>
    Public Sub FullReceiveBuffer_KeepsTheNewestMaxInputLenBytes()
        port.MaxInputLen = 8
        port.PortOpen = True

        SendFromFar(Enumerable.Range(0, 20).Select(Function(i) CByte(i)).ToArray())
        Assert.True(WaitUntil(Function() port.InBufferCount = 8))
        ' The pause lets all 20 bytes arrive, so the check sees the buffer after its oldest bytes
        ' were dropped: with 0 to 19 sent and room for 8, 12 to 19 remain.
        Thread.Sleep(500)

        Assert.Equal(Enumerable.Range(12, 8).Select(Function(i) CByte(i)).ToArray(), port.InputArray())
    End Sub
End Class
