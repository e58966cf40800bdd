Imports System.Text
Imports System.Threading
Imports System.Text.ASCIIEncoding

Public Class SerialPort
    Implements System.IDisposable

    ''' <summary>
    ''' Passed by reference to SetCommTimeouts, so field order must stay as declared.
    ''' </summary>
    Private Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Int32
        Dim ReadTotalTimeoutMultiplier As Int32
        Dim ReadTotalTimeoutConstant As Int32
        Dim WriteTotalTimeoutMultiplier As Int32
        Dim WriteTotalTimeoutConstant As Int32
    End Structure

    ''' <summary>
    ''' Passed as the function code to EscapeCommFunction.
    ''' </summary>
    Private Enum ControlLines
        '   Hard-coded values for Escape Characters
        SetRTS = 3
        ClearRTS = 4
        SetDTR = 5
        ClearDTR = 6
    End Enum

    Private Structure COMSTAT
        Public fBitFields As Int32
        Public cbInQue As Int32				'The number of bytes of received data currently in the driver's receive buffer,
        Public cbOutQue As Int32			'The number of bytes of data currently in the driver's transmit buffer,
    End Structure

    Private Enum StopbitValue
        STOPBITS_1 = 0
        STOPBITS_15 = 1
        STOPBITS_20 = 2
    End Enum

    ''' <summary>
    ''' Passed by reference to GetCommState and SetCommState, so field order and sizes must stay as
    ''' declared.
    ''' </summary>
    Private Structure DCB
        Public DCBlength As Int32 ' sizeof(DCB) 
        Public BitRate As Int32 ' Baudrate at which running        
        Public Bits As Int32 ' See bits below *
        Public wReserved As Int16 ' Not currently used 
        Public XonLim As Int16 ' Minimum number of bytes in use before sending XON    
        Public XoffLim As Int16 ' Maximum number of bytes in use before sending XOFF 
        Public ByteSize As Byte '  Number of bits/byte, 4-8 
        Public Parity As Byte ' parity (0-4)             
        Public StopBits As Byte ' 0,1,2 = 1, 1.5, 2       
        Public XonChar As Char ' Tx and Rx XON char 
        Public XoffChar As Char ' Tx and Rx XOFF character       
        Public ErrorChar As Char ' Error replacement char 
        Public EofChar As Char '  End of Input character 
        Public EvtChar As Char '  Received Event character 
        Public wReserved1 As Int16 ' Fill for now.              
    End Structure

    '  DCB Bit definitions
    Private Const FBINARY As Int32 = &H1 '  Always True                
    Private Const FPARITY As Int32 = &H2 '  Check for parity error      
    Private Const FOUTXCTSFLOW As Int32 = &H4 '  Use Cts flow control      
    Private Const FOUTXDSRFLOW As Int32 = &H8 '  Use Dsr flow control 
    Private Const FDTRCONTROL As Int32 = &H30 ' DTR Flow control bit        
    Private Const FDSRSENSITIVITY As Int32 = &H40 ' Enable sensitivity on the Dsr line 
    Private Const FTXCONTINUEONXOFF As Int32 = &H80 '  Continue Tx when Rx buffer full 
    Private Const FOUTX As Int32 = &H100 '  Enable output xon/xoff      
    Private Const FINX As Int32 = &H200 '  Enable input xon/xoff       
    Private Const FERRORCHAR As Int32 = &H400 ' Enable replacement of error char 
    Private Const FNULL As Int32 = &H800 '  Enable null striping       
    Private Const FRTSCONTROL As Int32 = &H3000 '  RTS Flow control bit 
    Private Const FRTSHANDSHAKE As Int32 = &H2000 '  RTS Flow control field set to handshake
    Private Const FABORTONOERROR As Int32 = &H4000 '  Abort all reads on error   

    Private Const GENERIC_READ As Int32 = &H80000000
    Private Const GENERIC_WRITE As Int32 = &H40000000
    Private Const OPEN_EXISTING As Int32 = 3
    Private Const INVALID_HANDLE_VALUE As Int32 = -1
    Private Const PURGE_TXCLEAR As Int32 = &H4
    Private Const PURGE_RXCLEAR As Int32 = &H8

    ' Parity settings
    Private Const EVEN As Byte = 2
    Private Const MARK As Byte = 3
    Private Const NONE As Byte = 0
    Private Const ODD As Byte = 1
    Private Const SPACE As Byte = 4

    Private Const RATE_110 As Int32 = 110
    Private Const RATE_300 As Int32 = 300
    Private Const RATE_600 As Int32 = 600
    Private Const RATE_1200 As Int32 = 1200
    Private Const RATE_2400 As Int32 = 2400
    Private Const RATE_4800 As Int32 = 4800
    Private Const RATE_9600 As Int32 = 9600
    Private Const RATE_14400 As Int32 = 14400
    Private Const RATE_19200 As Int32 = 19200
    Private Const RATE_38400 As Int32 = 38400
    Private Const RATE_56000 As Int32 = 56000
    Private Const RATE_57600 As Int32 = 57600
    Private Const RATE_115200 As Int32 = 115200
    Private Const RATE_128000 As Int32 = 128000
    Private Const RATE_256000 As Int32 = 256000

    Private Const EV_RXCHAR As Int32 = 1
    Private Const CTS_ON As Int32 = &H10 ' Indicates CTS (Clear-to-Send) is on.
    Private Const DSR_ON As Int32 = &H20 ' Indicates DSR (Data Set Ready) is on.
    Private Const RING_ON As Int32 = &H40 ' Indicates Ring is detected.
    Private Const RLSD_ON As Int32 = &H80 ' Indicates RLSD (receive-line-signal-detect) is on.

    Private m_Handle As Int32 = INVALID_HANDLE_VALUE
    Private m_Port As Int32 = 1
    Private m_Parity As Byte = NONE
    Private m_DataBits As Byte = 8
    Private m_StopBits As Byte = StopbitValue.STOPBITS_1
    Private m_BaudRate As Int32 = RATE_9600
    Private m_TXBufferSize As Int32 = 512
    Private m_RXBufferSize As Int32 = 512
    Private m_Timeout As Int32 = 100
    Private m_RxBuffer As Byte()
    Private m_EnableOnComm As Boolean
    Private ReadThread As Thread
    ''' <summary>
    ''' Guards m_RxBuffer between the read thread and InputArray and InputString; unlike ReadThread
    ''' it is never cleared, so it still serves once the port is closed.
    ''' </summary>
    Private m_RxLock As New Object
    Private m_RTSEnable As Boolean
    Private m_DTREnable As Boolean
    Private m_EnableHardwareFlowcontrol As Boolean

    Public Event OnComm()

#Region " Serial Port Declares "
    Private Declare Function GetCommState Lib "Coredll" _
                    (ByVal hCommDev As Int32, ByRef DCB As DCB) As Int32

    Private Declare Function PurgeComm Lib "Coredll" _
                    (ByVal hFile As Int32, ByVal dwFlags As Int32) As Int32

    Private Declare Function SetCommState Lib "Coredll" _
                    (ByVal hFile As Int32, ByRef DCB As DCB) As Int32

    Private Declare Function SetCommTimeouts Lib "Coredll" _
                    (ByVal hFile As Int32, ByRef CommTimeouts As COMMTIMEOUTS) As Int32

    Private Declare Function SetupComm Lib "Coredll" _
                    (ByVal hFile As Int32, ByVal dwInQueue As Int32, ByVal dwOutQueue As Int32) As Int32

    Private Declare Function EscapeCommFunction Lib "Coredll" _
                    (ByVal nCid As Int32, ByVal nFunc As Int32) As Int32

    Private Declare Function CloseHandle Lib "Coredll" _
                    (ByVal hObject As Int32) As Int32

    Private Declare Function CreateFile Lib "Coredll" _
                    (ByVal FileName As String, ByVal dwDesiredAccess As Int32, _
                    ByVal dwShareMode As Int32, ByVal SecurityAttributes As Int32, _
                    ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, _
                    ByVal hTemplateFile As Int32) As Int32

    Private Class OVERLAPPED
        Public Internal As Int32
        Public InternalHigh As Int32
        Public Offset As Int32
        Public OffsetHigh As Int32
        Public hEvent As Int32
    End Class

    Private Declare Function ReadFile Lib "Coredll" _
                    (ByVal hFile As Int32, ByVal Buffer As Byte(), _
                    ByVal nNumberOfBytesToRead As Int32, ByRef NumberOfBytesRead As Int32, _
                    ByRef Overlapped As OVERLAPPED) As Int32

    Private Declare Function WriteFile Lib "Coredll" _
                    (ByVal hFile As Int32, ByVal Buffer As Byte(), _
                    ByVal nNumberOfBytesToWrite As Int32, ByRef NumberOfBytesWritten As Int32, _
                    ByRef Overlapped As OVERLAPPED) As Int32

    Private Declare Function GetCommModemStatus Lib "Coredll" _
                    (ByVal hFile As Int32, ByRef ifunc As Int32) As Int32

    Private Declare Function ClearCommError Lib "Coredll" _
                    (ByVal hFile As Int32, ByVal lpErrors As Int32, ByRef lpStat As COMSTAT) As Int32

#End Region

    Public Property CTSHandshaking() As Boolean
        Get
            Return m_EnableHardwareFlowcontrol
        End Get
        Set(ByVal Value As Boolean)
            m_EnableHardwareFlowcontrol = Value
            ' Turning handshaking on or off while open also empties both driver queues.
            If PortOpen Then
                UpdateCommState()
            End If
        End Set
    End Property

    Public Property EnableOnComm() As Boolean
        Get
            Return m_EnableOnComm
        End Get
        Set(ByVal Value As Boolean)
            m_EnableOnComm = Value
        End Set
    End Property

    Public Property BitRate() As Int32
        Get
            Return m_BaudRate
        End Get
        Set(ByVal Value As Int32)
            '   If valid bit ratio
            If Value = RATE_110 Or _
               Value = RATE_300 Or _
               Value = RATE_600 Or _
               Value = RATE_1200 Or _
               Value = RATE_2400 Or _
               Value = RATE_4800 Or _
               Value = RATE_9600 Or _
               Value = RATE_14400 Or _
               Value = RATE_19200 Or _
               Value = RATE_38400 Or _
               Value = RATE_56000 Or _
               Value = RATE_57600 Or _
               Value = RATE_115200 Or _
               Value = RATE_128000 Or _
               Value = RATE_256000 Then
                m_BaudRate = Value
                '   If COM port already open
                If m_Handle <> INVALID_HANDLE_VALUE Then
                    '   Reset immediately
                    UpdateCommState()
                End If
            Else
                Throw New Exception("Invalid serial port speed.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raw handle, -1 while the port is closed.
    ''' </summary>
    Public ReadOnly Property CommID() As Int32
        Get
            Return m_Handle
        End Get
    End Property

    Public Property CommPort() As Int32
        Get
            Return m_Port
        End Get
        Set(ByVal Value As Int32)
            Dim bWasOpen As Boolean = False

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                bWasOpen = True
            End If
            '   If invalid COM port number
            If Value < 1 Then
                Throw New Exception("Invalid port number")
            End If
            m_Port = Value
            '   Close serial port if already open
            If bWasOpen Then
                ' Changing the port while open closes it; it is not reopened on the new port.
                m_Handle = Close()
            End If
        End Set
    End Property

    Public Property DataBits() As Int32
        Get
            Return m_DataBits
        End Get
        Set(ByVal Value As Int32)
            Select Case Value
                Case 5
                    m_DataBits = Value
                Case 6
                    m_DataBits = Value
                Case 7
                    m_DataBits = Value
                Case 8
                    m_DataBits = Value
                Case Else
                    Throw New Exception("Invalid number of data bits.")
            End Select
            '   If COM port open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                UpdateCommState()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The read thread picks up a larger value on its next pass; the driver queue changes only when
    ''' settings are next applied.
    ''' </summary>
    Public Property MaxInputLen() As Int32
        '   Buffer Size will apply only to new I/O Buffers created after this property is set. 
        Get
            Return m_RXBufferSize
        End Get
        Set(ByVal Value As Int32)
            m_RXBufferSize = Value
        End Set
    End Property

    Public Property MaxOutputLen() As Int32
        Get
            Return m_TXBufferSize
        End Get
        Set(ByVal Value As Int32)
            m_TXBufferSize = Value
        End Set
    End Property

    Public Property Parity() As String
        Get
            '   See Serial port parity enum.
            Select Case m_Parity
                Case EVEN
                    Return "E"
                Case MARK
                    Return "M"
                Case NONE
                    Return "N"
                Case ODD
                    Return "O"
                Case SPACE
                    Return "S"
            End Select
        End Get
        Set(ByVal Value As String)
            Dim sParity As String

            ' Only the first letter counts and case is ignored, so "even" selects "E". An empty
            ' string throws.
            If Len(Value) > 1 Then
                Value = Value.Substring(0, 1)
            End If
            sParity = UCase(Value)

            '   See Serial port parity enum.
            Select Case sParity
                Case "E" : m_Parity = EVEN
                Case "M" : m_Parity = MARK
                Case "N" : m_Parity = NONE
                Case "O" : m_Parity = ODD
                Case "S" : m_Parity = SPACE
                Case Else
                    Throw New Exception("Invalid parity.")
            End Select

            '   If COM port open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                UpdateCommState()
            End If
        End Set
    End Property

    Public Property PortOpen() As Boolean
        Get
            If m_Handle = INVALID_HANDLE_VALUE Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            '   If True, open the port.
            If Value Then
                Open()
            Else
                ' Close always returns INVALID_HANDLE_VALUE, which marks the port closed.
                m_Handle = Close()
                '   If port closed successfully
                If m_Handle = INVALID_HANDLE_VALUE Then
                    Thread.Sleep(10)
                    ReadThread = Nothing
                End If
            End If
        End Set
    End Property

    Public Property StopBits() As Single
        Get
            Select Case m_StopBits
                Case StopbitValue.STOPBITS_1
                    Return 1
                Case StopbitValue.STOPBITS_15
                    Return 1.5
                Case StopbitValue.STOPBITS_20
                    Return 2
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case Value
                Case 1
                    m_StopBits = StopbitValue.STOPBITS_1
                Case 1.5
                    m_StopBits = StopbitValue.STOPBITS_15
                Case 2
                    m_StopBits = StopbitValue.STOPBITS_20
                Case Else
                    Throw New Exception("Invalid number of stop bits.")
            End Select

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                UpdateCommState()
            End If
        End Set
    End Property

    Public Property Timeout() As Int32
        Get
            Return m_Timeout
        End Get
        Set(ByVal Value As Int32)
            m_Timeout = Value
            '   If COM port opened
            If m_Handle <> INVALID_HANDLE_VALUE Then
                UpdateCommState()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no bytes are waiting. Otherwise it hands back every buffered byte and
    ''' empties the buffer, so each byte is returned once.
    ''' </summary>
    Public Function InputArray() As Byte()
        Dim iBuffer() As Byte

        If Not m_RxBuffer Is Nothing Then
            Monitor.Enter(m_RxLock)
            ReDim iBuffer(m_RxBuffer.Length - 1)
            '   Move from rxBuffer to iBuffer
            m_RxBuffer.CopyTo(iBuffer, 0)
            '   Kill rxBuffer
            m_RxBuffer = Nothing
            Monitor.Exit(m_RxLock)
        End If

        Return iBuffer
    End Function

    ''' <summary>
    ''' Returns Nothing when no bytes are waiting. Bytes are decoded as ASCII and the buffer is
    ''' emptied.
    ''' </summary>
    Public Function InputString() As String
        Dim iBuffer() As Byte
        Dim objStr As New ASCIIEncoding

        If Not m_RxBuffer Is Nothing AndAlso m_RxBuffer.Length > 0 Then
            Monitor.Enter(m_RxLock)
            ReDim iBuffer(m_RxBuffer.Length - 1)
            '   Move from rxBuffer to iBuffer
            m_RxBuffer.CopyTo(iBuffer, 0)
            '   Kill rxBuffer
            m_RxBuffer = Nothing
            Monitor.Exit(m_RxLock)
            Return objStr.GetString(iBuffer, 0, iBuffer.Length)
        End If
    End Function

    Public Sub New()
        MyBase.New()

        m_RTSEnable = True
        m_DTREnable = True
    End Sub

    ''' <summary>
    ''' Unlike the property setters, nothing here throws. Any parity other than an upper-case "E",
    ''' "M", "O" or "S" becomes none, any stop-bit count other than 1.5 or 2 becomes 1, and the
    ''' speed and data bits are stored unchecked.
    ''' </summary>
    Public Sub New(ByVal port As Int32, ByVal BitRate As Int32, ByVal parity As String, ByVal databits As Int32, ByVal stopbits As Single)
        MyBase.New()

        m_Port = port
        m_BaudRate = BitRate

        '   Serial port parity enum.
        Select Case parity
            Case "E" : m_Parity = EVEN
            Case "M" : m_Parity = MARK
            Case "O" : m_Parity = ODD
            Case "S" : m_Parity = SPACE
            Case Else : m_Parity = NONE
        End Select

        '   Data bits
        Select Case databits
            Case 5
                m_DataBits = databits
            Case 6
                m_DataBits = databits
            Case 7
                m_DataBits = databits
            Case Else
                m_DataBits = databits
        End Select

        Select Case stopbits
            Case 1.5 : m_StopBits = StopbitValue.STOPBITS_15
            Case 2 : m_StopBits = StopbitValue.STOPBITS_20
            Case Else : m_StopBits = StopbitValue.STOPBITS_1
        End Select

        m_RTSEnable = True
        m_DTREnable = True

    End Sub

    ''' <summary>
    ''' ASCII encoding turns characters above 127 into "?". Nothing is sent while the port is
    ''' closed.
    ''' </summary>
    Public Sub Output(ByVal Value As String)
        Dim objStr As New ASCIIEncoding

        '   If serial port open
        If m_Handle <> INVALID_HANDLE_VALUE Then
            '   Convert String to byte()
            Output(objStr.GetBytes(Value))
        End If
    End Sub

    Public Sub Output(ByVal Value() As Byte)
        Dim iBytesWritten As Int32 = 0
        Dim iRetval As Int32

        '   If serial port open
        If m_Handle <> INVALID_HANDLE_VALUE Then
            '   Send data to serial port
            iRetval = WriteFile(m_Handle, Value, Value.Length, iBytesWritten, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Bytes received but not yet taken by InputArray or InputString, and 0 while the port is
    ''' closed.
    ''' </summary>
    Public ReadOnly Property InBufferCount() As Int32
        Get
            If PortOpen And Not IsNothing(m_RxBuffer) Then
                Return m_RxBuffer.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Private Function Open() As Boolean

        If m_Port > 0 Then

            If m_Handle > 0 Then
                m_Handle = Close()
            End If

            ' Port 3 opens the device "COM3:". Share mode 0 requests exclusive access.
            m_Handle = CreateFile("COM" & m_Port.ToString & ":", GENERIC_READ Or GENERIC_WRITE, 0, Nothing, OPEN_EXISTING, 0, Nothing)

            ' Returns False when CreateFile fails, and also when m_Port is not positive.
            If m_Handle <> INVALID_HANDLE_VALUE Then
                '   Start monitoring the serial port
                ReadThread = New Thread(AddressOf Me.ReadThreadProc)
                ReadThread.Start()

                ' Settings chosen while the port was closed are applied now.
                UpdateCommState()
                ' EscapeCommFunction is only called while a handle is open, so line states stored
                ' while closed are sent here.
                If m_DTREnable Then
                    DTREnable = True
                End If
                If m_RTSEnable Then
                    RTSEnable = True
                End If

                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Sub ReadThreadProc()
        Dim iNumBytesRead As Int32 = -1
        Dim iCurrentBytesRead As Int32 = 0
        ' ReadFile is asked for at most m_RXBufferSize bytes, so one chunk never exceeds the
        ' limit. The array is trimmed to the bytes actually read further down, and the length test
        ' below grows it again on the next pass.
        Dim bBuffer(m_RXBufferSize - 1) As Byte
        Dim startCopy As Int32
        Dim iBuf() As Byte

        ' The loop ends only when m_Handle becomes invalid. Each ReadFile returns after at most
        ' Timeout milliseconds, with or without data, so the handle is rechecked at least that
        ' often.
        While m_Handle <> INVALID_HANDLE_VALUE

            '   If buffer size has changed
            If bBuffer.Length < m_RXBufferSize Then
                '   we need ot redim the buffer
                ReDim bBuffer(m_RXBufferSize - 1)
            End If

            '   Read a buffer
            iNumBytesRead = ReadFile(m_Handle, bBuffer, m_RXBufferSize, iCurrentBytesRead, Nothing)

            If iCurrentBytesRead > 0 Then
                ' InputArray and InputString take this same lock, so a chunk is never appended
                ' while they copy and clear the buffer.
                Monitor.Enter(m_RxLock)

                Dim oldiRxBuff As Int32 = 0

                ' m_RxBuffer is Nothing before the first chunk and after InputArray or InputString
                ' takes it, so reading Length fails and the byte count stays 0.
                Try
                    oldiRxBuff = m_RxBuffer.Length
                Catch

                End Try

                '   Make the buffer for this chunk the right size
                ReDim Preserve bBuffer(iCurrentBytesRead - 1)
                '   Size rxBuffer for new chunk
                Dim totLength As Int32 = oldiRxBuff + iCurrentBytesRead

                '   If buffer for serial data will overrun
                If totLength > m_RXBufferSize Then
                    '   Determine number of bytes to cut
                    startCopy = m_RXBufferSize - iCurrentBytesRead
                    '   Redim a buffer to store ccurrentrxbuffer
                    ReDim iBuf(startCopy - 1)
                    '   Copy rxbuffer minus lost bytes to sBuffer
                    System.Array.Copy(m_RxBuffer, oldiRxBuff - startCopy, iBuf, 0, startCopy)
                    '   We now have enough room in rxbuffer, b/c we cut the bytes that would overrun
                    ReDim m_RxBuffer(m_RXBufferSize - 1)
                    ' The buffer is full, so only the newest MaxInputLen bytes are kept. Example:
                    ' limit 512, 400 bytes held, 200 bytes just read; startCopy = 312, so the last
                    ' 312 old bytes (from index 88) move to the front and the 200 new bytes follow
                    ' at 312, for exactly 512.
                    iBuf.CopyTo(m_RxBuffer, 0)
                    bBuffer.CopyTo(m_RxBuffer, startCopy)
                Else
                    '   Resize rxBuffer for size of new chunk
                    ReDim Preserve m_RxBuffer(oldiRxBuff + iCurrentBytesRead - 1)
                    bBuffer.CopyTo(m_RxBuffer, oldiRxBuff)
                End If
                Monitor.Exit(m_RxLock)

                '   Generate comm event if enabled
                If m_EnableOnComm Then
                    ' Raised on the read thread and outside the lock, once per chunk rather than
                    ' once per byte; handlers must not assume they run on the UI thread.
                    RaiseEvent OnComm()
                End If
            End If

            ' Yields the processor between reads.
            Thread.Sleep(1)
        End While
    End Sub

    Private Sub UpdateCommState()
        Dim lRetVal As Int32
        Dim oDCB As DCB
        Dim oCommTimeouts As COMMTIMEOUTS

        ' Both driver queues are emptied first, so changing any setting while the port is open
        ' drops unsent and unread bytes.
        lRetVal = PurgeComm(m_Handle, PURGE_TXCLEAR Or PURGE_RXCLEAR)

        ' Reading the current state first keeps every DCB field not set below at the driver's
        ' value.
        lRetVal = GetCommState(m_Handle, oDCB)

        ' SetBits only touches the parity and CTS/RTS flow-control bits of the value read above.
        SetBits(oDCB)
        oDCB.StopBits = m_StopBits
        oDCB.ByteSize = m_DataBits
        oDCB.Parity = m_Parity
        oDCB.BitRate = BitRate
        ' Chr(17) and Chr(19) are the standard XON (DC1) and XOFF (DC3) codes.
        oDCB.XonChar = Chr(17)
        oDCB.XoffChar = Chr(19)
        lRetVal = SetCommState(m_Handle, oDCB)

        ' Queue sizes from MaxInputLen and MaxOutputLen reach the driver only here, which runs on
        ' open or on a change of speed, parity, data bits, stop bits, timeout or handshaking.
        lRetVal = SetupComm(m_Handle, m_RXBufferSize, m_TXBufferSize)

        oCommTimeouts.ReadIntervalTimeout = 0
        oCommTimeouts.ReadTotalTimeoutMultiplier = 0
        ' With interval and multiplier at 0, a read waits at most Timeout milliseconds in total,
        ' 100 by default.
        oCommTimeouts.ReadTotalTimeoutConstant = Timeout
        ' A write may take 10 ms per byte plus 100 ms; for example, 50 bytes allow 600 ms.
        oCommTimeouts.WriteTotalTimeoutMultiplier = 10
        oCommTimeouts.WriteTotalTimeoutConstant = 100
        lRetVal = SetCommTimeouts(m_Handle, oCommTimeouts)

    End Sub

    Private Sub SetBits(ByRef DCB As DCB)

        If m_Parity = NONE Then
            ' A mask built as &HFFFF minus a flag clears that flag and leaves only the low 16 bits
            ' of Bits.
            DCB.Bits = DCB.Bits And (&HFFFF - FPARITY)
        Else
            DCB.Bits = DCB.Bits Or FPARITY
        End If

        If Not m_EnableHardwareFlowcontrol Then
            DCB.Bits = DCB.Bits And (&HFFFF - FOUTXCTSFLOW)
            ' FRTSCONTROL covers two bits (&H3000), so the whole field is written to 0 here or to
            ' handshake (&H2000) below; both bits set would be toggle mode.
            DCB.Bits = DCB.Bits And (&HFFFF - FRTSCONTROL)
        Else
            DCB.Bits = DCB.Bits Or FOUTXCTSFLOW
            DCB.Bits = (DCB.Bits And (&HFFFF - FRTSCONTROL)) Or FRTSHANDSHAKE
        End If

    End Sub

    Public Property RTSEnable() As Boolean
        Get
            Return m_RTSEnable
        End Get
        Set(ByVal Value As Boolean)
            m_RTSEnable = Value

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                If Value Then
                    EscapeCommFunction(m_Handle, ControlLines.SetRTS)
                Else
                    EscapeCommFunction(m_Handle, ControlLines.ClearRTS)
                End If
            End If
        End Set
    End Property

    Public Property DTREnable() As Boolean
        Get
            Return m_DTREnable
        End Get
        Set(ByVal Value As Boolean)
            m_DTREnable = Value

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                If Value Then
                    EscapeCommFunction(m_Handle, ControlLines.SetDTR)
                Else
                    EscapeCommFunction(m_Handle, ControlLines.ClearDTR)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns False while the port is closed, as do DSR, CD and RI.
    ''' </summary>
    Public ReadOnly Property CTS() As Boolean
        Get
            Dim iStat As Int32

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                GetCommModemStatus(m_Handle, iStat)
                CTS = CBool(iStat And CTS_ON)
            End If
        End Get
    End Property

    Public ReadOnly Property DSR() As Boolean
        Get
            Dim iStat As Int32

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                GetCommModemStatus(m_Handle, iStat)
                DSR = CBool(iStat And DSR_ON)
            End If
        End Get
    End Property

    Public ReadOnly Property CD() As Boolean
        Get
            Dim iStat As Int32

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                GetCommModemStatus(m_Handle, iStat)
                CD = CBool(iStat And RLSD_ON)
            End If
        End Get
    End Property

    Public ReadOnly Property RI() As Boolean
        Get
            Dim iStat As Int32

            '   If COM port is open
            If m_Handle <> INVALID_HANDLE_VALUE Then
                GetCommModemStatus(m_Handle, iStat)
                RI = CBool(iStat And RING_ON)
            End If
        End Get
    End Property

    Private Function Close() As Int32
        If m_Handle <> INVALID_HANDLE_VALUE Then

            ' close the Comm port
            Dim iRetval As Int32 = CloseHandle(m_Handle)
            If iRetval < 0 Then
                Throw New Exception("Unable to close serial port.")
            End If
        End If

        ' Set to invalid port number
        Return INVALID_HANDLE_VALUE
    End Function

    Public Sub Dispose() Implements System.IDisposable.Dispose
        System.GC.SuppressFinalize(Me)

        ' The port is closed only if it is open.
        If m_Handle <> INVALID_HANDLE_VALUE Then
            PortOpen = False
        End If
    End Sub
End Class
