' The serial library's example: asks the probe for one reading and prints the frame in hex.
' Usage: Example.exe [port number], port 8 (COM8) when none is given.
Module Example
    Private WithEvents port As CFSerialClass.SerialIO.SerialPort
    Private ReadOnly arrived As New AutoResetEvent(False)

    Function Main(ByVal args As String()) As Integer
        port = New CFSerialClass.SerialIO.SerialPort()
        port.CommPort = If(args.Length > 0, CInt(args(0)), 8)
        port.BitRate = 57600
        port.EnableOnComm = True
        port.PortOpen = True
        If Not port.PortOpen Then
            Console.WriteLine("Cannot open COM" & port.CommPort & ".")
            Return 1
        End If

        port.Output("D" & vbCr)
        Dim frame As Byte() = Nothing
        If arrived.WaitOne(5000) Then
            frame = port.InputArray()
        End If
        port.PortOpen = False

        If frame Is Nothing Then
            Console.WriteLine("No answer from the probe.")
            Return 1
        End If
        Console.WriteLine(BitConverter.ToString(frame).Replace("-", " "))
        Return 0
    End Function

    Private Sub port_OnComm() Handles port.OnComm
        arrived.Set()
    End Sub
End Module
