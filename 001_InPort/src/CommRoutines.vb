Module CommRoutines
    Public WithEvents sPort As System.IO.Ports.SerialPort
    Dim blnReturn As Boolean

    ''' <summary>
    ''' Any open port is closed before being replaced. Error 57 makes it retry by calling itself,
    ''' up to iRetries times, and other open errors leave the port closed. commsOpened is not set
    ''' here.
    ''' </summary>
    Public Sub openComms(Optional ByVal iRetries As Short = 3)
        If Not sPort Is Nothing Then If sPort.IsOpen Then sPort.Close()
        sPort = New IO.Ports.SerialPort
        'the following values define the characteristics of the communcation with the sonde
        With sPort
            .PortName = "COM8"
            .BaudRate = 57600
            .Parity = IO.Ports.Parity.None
            .DataBits = 8
            .StopBits = IO.Ports.StopBits.One
            .Handshake = IO.Ports.Handshake.None
            .NewLine = vbCr
            .RtsEnable = False
            .DtrEnable = False
        End With
        'try to open the port; display, in case of error
        'this is necessary before updating the comports combo too show the real baud rates
        Try
            sPort.Open()
        Catch ex As Exception
            If Err.Number = 57 And iRetries > 0 Then openComms(iRetries - 1) 'try again
        End Try
    End Sub

    ''' <summary>
    ''' Always returns True; failures such as sPort being Nothing are swallowed.
    ''' </summary>
    Friend Function closeComms() As Boolean
        'retrieves commports form old and then closes it
        Try
            sPort.Close()
            sPort.Dispose() 'necessary to avoid zombie threads
            commsOpened = False
        Catch ex As Exception
        End Try
        Return True
    End Function


    Friend Function commSend(ByVal strTheString As String) As Boolean
        Try
            sPort.WriteLine(strTheString)
            Return True
        Catch ex As Exception
        End Try
    End Function

    Friend Function commRecv(ByRef aString As String) As Boolean
        Try

        Catch ex As Exception

        End Try
    End Function
    Friend Sub EnableWait()
        Cursor.Current = Cursors.WaitCursor
    End Sub
    Friend Sub DisableWait()
        Cursor.Current = Cursors.Default
    End Sub
    Friend Function connReqCals() As Boolean
        Try
            sPort.WriteLine("C")
            Return True
        Catch ex As TimeoutException
            ' A timeout triggers a resend by recursion, and True is returned whatever the retry
            ' returned.
            connReqCals()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
