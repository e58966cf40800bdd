''' <summary>
''' Holds the program-wide state that the forms share: the probe's calibration coefficients, the
''' current site and borehole, the form references and a set of status flags. It also holds the
''' routines that move this state to and from the local SQL Server CE tables, through readData for
''' queries and commExec for statements. Most queries take their key from strSiteCode rather than
''' from a parameter, so the caller must set that field first. Form switching always calls
''' closeForms before creating new forms. The byte helpers turn raw probe input into signed decimal
''' values.
''' </summary>
Module MiscRoutines

    Public strCalibration As String 'calibration data to download
    Public strOperator As String
    Public strReadings As String 'readingsdata 
    Public strInput As String 'raw input from probe
    'calibration factors
    Public cProbe As Short
    Public cUnits As Char
    Public A0Offset As Double
    Public B0Offset As Double
    Public AplusP0 As Double
    Public AplusP1 As Double
    Public AplusP2 As Double
    Public AplusP3 As Double
    Public AplusP4 As Double
    Public AplusC0 As Double
    Public AplusC1 As Double
    Public AplusC2 As Double
    Public AplusC3 As Double
    Public AplusC4 As Double
    Public AminusP0 As Double
    Public AminusP1 As Double
    Public AminusP2 As Double
    Public AminusP3 As Double
    Public AminusP4 As Double
    Public AminusC0 As Double
    Public AminusC1 As Double
    Public AminusC2 As Double
    Public AminusC3 As Double
    Public AminusC4 As Double
    Public BplusP0 As Double
    Public BplusP1 As Double
    Public BplusP2 As Double
    Public BplusP3 As Double
    Public BplusP4 As Double
    Public BplusC0 As Double
    Public BplusC1 As Double
    Public BplusC2 As Double
    Public BplusC3 As Double
    Public BplusC4 As Double
    Public BminusP0 As Double
    Public BminusP1 As Double
    Public BminusP2 As Double
    Public BminusP3 As Double
    Public BminusP4 As Double
    Public BminusC0 As Double
    Public BminusC1 As Double
    Public BminusC2 As Double
    Public BminusC3 As Double
    Public BminusC4 As Double
    Public AC0 As Double
    Public AC1 As Double
    Public AC2 As Double
    Public AC3 As Double
    Public AC4 As Double
    Public AC5 As Double
    Public AP0 As Double
    Public AP1 As Double
    Public AP2 As Double
    Public AP3 As Double
    Public AP4 As Double
    Public AP5 As Double
    Public BC0 As Double
    Public BC1 As Double
    Public BC2 As Double
    Public BC3 As Double
    Public BC4 As Double
    Public BC5 As Double
    Public BP0 As Double
    Public BP1 As Double
    Public BP2 As Double
    Public BP3 As Double
    Public BP4 As Double
    Public BP5 As Double
    Public cCalDate As DateTime
    Public setSite As String

    Public strSiteCode As String
    Public strSiteName As String
    Public dtReadingsDate As DateTime
    Public strReadingsDate As String
    Public intBoreholes As Short
    Public intSamples As Short

    'Variable to store forms
    Public frmWelcome As Form
    Public frmCal As Form
    Public frmSetup1 As Form
    Public frmSetup2 As Form
    Public frmUse1 As Form
    Public frmUse2 As Form
    Public frmErr As Form
    Public frmDump As Form
    Public frmDump0 As Form
    Public frmShow As Form
    Public frmShow1 As Form
    Public strProbeType As String
    Public strShowBorehole As String
    Public strHoleToShow As String
    Public strAorB As String
    Public g_Hole As String
    Public bHoleToShow As Borehole
    Public dblthis As Double

    ''' <summary>
    ''' Windows CE sound call. The name goes in as a Char array, and the flags below choose how that
    ''' name is read.
    ''' </summary>
    Public Declare Function PlaySound Lib "coredll.dll" (ByVal szSound() As Char, ByVal hMod As IntPtr, ByVal flags As PlaySoundFlags) As Integer

    ''' <summary>
    ''' One probe reading for a borehole: the minimum and maximum for the A and B axes in the 0 and
    ''' 180 directions, the raw readings, and the operator, temperature and sequence number.
    ''' </summary>
    Friend Structure Reading
        Public SiteCode As String
        Public Probe As Short
        Public Borehole As String
        Public A0Min As Double
        Public A0Max As Double
        Public B0Min As Double
        Public B0Max As Double
        Public A180Min As Double
        Public A180Max As Double
        Public B180Min As Double
        Public B180Max As Double
        Public A0Reading As Short
        Public A180Reading As Short
        Public B0Reading As Short
        Public B180Reading As Short
        Public RDate As String
        Public Op As String
        Public Temp As Short
        Public SeqNo As Short
    End Structure
    ''' <summary>
    ''' Bit flags that are combined with Or. SND_RESOURCE already includes the SND_MEMORY bit
    ''' (&amp;H40000 Or &amp;H4), and SND_ALIAS_ID includes the SND_ALIAS bit.
    ''' </summary>
    Public Enum PlaySoundFlags
        SND_SYNC = &H0 '   play synchronously (default)
        SND_ASYNC = &H1 '   play asynchronously
        SND_NODEFAULT = &H2 '   do not play a system default sound if the sound cannot be found
        SND_MEMORY = &H4
        SND_LOOP = &H8 '   loop the sound until next sndPlaySound
        SND_NOSTOP = &H10 '   don't stop any currently playing sound
        SND_NOWAIT = &H2000
        SND_ALIAS = &H10000 '   name is a WIN.INI [sounds] entry
        SND_ALIAS_ID = &H110000 '   name is a WIN.INI [sounds] entry identifier
        SND_FILENAME = &H20000 '   name is a file name
        SND_RESOURCE = &H40004 '   name is a resource name or atom
    End Enum

    Public resMgr As System.Resources.ResourceManager = New System.Resources.ResourceManager("In_Port.strings", System.Reflection.Assembly.GetExecutingAssembly())
    Public ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
    Public commsOpened As Boolean = False
    Friend blnContacted As Boolean = False
    Public calsRead As Boolean = False
    Public icheckDiff As Short = 5
    Public blnRenewCals As Boolean = False
    ''' <summary>
    ''' Passing False turns off user overrides, so dates written to the database use the fixed en-US
    ''' pattern whatever the device's regional settings are.
    ''' </summary>
    Private cultureUS As New System.Globalization.CultureInfo("en-US", False)
    Public blnRedisplay As Boolean = False
    Public blnStableWait As Boolean = False

    Private Function sqlText(ByVal s As String) As String
        'doubles single quotes so that a value can stand inside a sql string literal
        Return Replace(s, "'", "''")
    End Function

    ''' <summary>
    ''' Sends the text as one line ending in vbCr and drops commSend's success flag.
    ''' </summary>
    Friend Sub sendToProbe(ByVal txString As String)
        commSend(txString)
    End Sub

    ''' <summary>
    ''' Order: the serial port closes first, then the database connection, then the application
    ''' exits.
    ''' </summary>
    Friend Sub shutDown()
        closeComms()
        connClose()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' cCalDate is compared only with the newest CalDate stored for cProbe. A row is inserted only
    ''' when there is no row yet or cCalDate is strictly later, so reloading the same or an older
    ''' calibration adds nothing. The date is written as text in the en-US format.
    ''' </summary>
    Friend Function saveCals() As Boolean
        Dim dr As SqlServerCe.SqlCeDataReader
        Dim CalDate As Date
        Dim CmdTxt As String
        'check if this is new calibration data
        Dim strCalDate As String = cCalDate.ToString(cultureUS.DateTimeFormat)
        ' Newest first, so when a probe has several rows the date compared is the latest.
        CmdTxt = "select CalDate from Calibration where ProbeNo=" & cProbe & " order by CalDate desc"
        dr = readData(CmdTxt)
        If dr.Read Then 'read only a single record from database
            CalDate = dr.GetDateTime(0)
            If cCalDate > CalDate Then
                CmdTxt = "insert into calibration (ProbeNo,Operator,Samples,Units,CalDate)values (" & cProbe & ",'" & sqlText(strOperator) & "'," & intSamples & ",'" & sqlText(cUnits) & "','" & strCalDate & "')"
                commExec(CmdTxt)
            End If
        Else 'no calds stored at all: this is definitely new date
            CmdTxt = "insert into calibration (ProbeNo,Operator,Samples,Units,CalDate)values (" & cProbe & ",'" & sqlText(strOperator) & "'," & intSamples & ",'" & sqlText(cUnits) & "','" & strCalDate & "')"
            commExec(CmdTxt)
        End If
        dr.Close()
    End Function
    ''' <summary>
    ''' Loads the calibration for whatever probe number is currently in cProbe.
    ''' </summary>
    Friend Function readCalsFromFile() As Boolean
        readCalsFromFile = connReadCals(cProbe)
    End Function
    ''' <summary>
    ''' The query keys on the module's strSiteCode, not on strSite. When a row is found it
    ''' overwrites the site name, the borehole count and the operator. When no row is found the
    ''' fields are left as they were and the function returns False.
    ''' </summary>
    Friend Function readSite(ByVal strSite As String) As Boolean
        Dim CmdTxt As String
        Dim dr As SqlServerCe.SqlCeDataReader
        CmdTxt = "select SiteCode,SiteName,Operator,Boreholes from Site where SiteCode = '" & sqlText(strSiteCode) & "'"
        dr = readData(CmdTxt)
        If dr.Read Then
            strSiteCode = dr("SiteCode")
            strSiteName = dr("SiteName")
            intBoreholes = dr("Boreholes")
            strOperator = dr("Operator")
            dr.Close()
            Return True
        Else
            dr.Close()
            Return False
        End If


    End Function
    ''' <summary>
    ''' "N" inserts a new row. Any other character updates the row whose SiteCode equals
    ''' strSiteCode, and changes nothing if there is no such row.
    ''' </summary>
    Friend Function saveSite(ByVal NeworAmend As Char) As Boolean
        Dim cmdtext As String
        If NeworAmend = "N" Then
            cmdtext = "insert into Site (SiteCode, SiteName,Operator, Boreholes) " & _
                        "values ('" & sqlText(strSiteCode) & "','" & sqlText(strSiteName) & "','" & sqlText(strOperator) & "'," & intBoreholes & ")"
        Else
            cmdtext = "Update Site set SiteName = '" & sqlText(strSiteName) & "',Operator = '" & sqlText(strOperator) & "',Boreholes = " & intBoreholes & " where SiteCode = '" & sqlText(strSiteCode) & "'"
        End If
        commExec(cmdtext)
        ' commExec throws on a failed statement, so reaching here means it is saved.
        Return True
    End Function
    ''' <summary>
    ''' Readings go first, then boreholes, then the site, so no child rows are left pointing to a
    ''' site that has been removed. If one statement fails, the error text is shown and the deletes
    ''' already done stay in place.
    ''' </summary>
    Friend Sub deleteSite()
        Dim cmdtext As String
        Try
            cmdtext = "delete from reading where sitecode='" & sqlText(strSiteCode) & "'"
            commExec(cmdtext)
            cmdtext = "delete from borehole where sitecode='" & sqlText(strSiteCode) & "'"
            commExec(cmdtext)
            cmdtext = "delete from site where sitecode='" & sqlText(strSiteCode) & "'"
            commExec(cmdtext)
            MessageBox.Show("Site " & strSiteName & " deleted")


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The wait cursor is set only when the "C" request was written. It stays until DisableWait is
    ''' called, for example by startAgain.
    ''' </summary>
    Friend Function requestCals() As Boolean
        If connReqCals() Then
            EnableWait() 'expects calibrations now
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The second column joins the borehole number with its A0 direction in parentheses, for
    ''' display. The reader is handed to build_borehole_combo and is not closed here.
    ''' </summary>
    Friend Sub popBoreholeCombo(ByRef cmbCombo As ComboBox)
        Dim dr As SqlServerCe.SqlCeDataReader
        Dim CmdTxt As String
        CmdTxt = "select BoreholeNo,BoreholeNo  + '(' + a0dir + ')'from Borehole where SiteCode = '" & sqlText(strSiteCode) & "'"
        dr = readData(CmdTxt) 'placed here in main form
        build_borehole_combo(dr, cmbCombo)
    End Sub

    ''' <summary>
    ''' count(*) comes back as a single row. It is read into a Short.
    ''' </summary>
    Friend Function countBoreholes(ByVal strSite As String) As Short
        Dim dr As SqlServerCe.SqlCeDataReader
        Dim CmdTxt As String
        CmdTxt = "select count(*) from borehole where sitecode = '" & sqlText(strSite) & "'"
        dr = readData(CmdTxt) 'placed here in main form
        dr.Read()
        countBoreholes = dr(0)
        dr.Close()
    End Function

    ''' <summary>
    ''' The name is padded to six characters, so "B1" becomes "B1" followed by four spaces, and it
    ''' is compared with that padded value. A name of six or more characters is left as it is.
    ''' Readings of the hole are deleted after the borehole row.
    ''' </summary>
    Friend Sub deleteHole(ByVal strHole As String)
        Dim CmdTxt As String
        strHole = strHole.PadRight(6)
        CmdTxt = "delete from Borehole where SiteCode = '" & sqlText(strSiteCode) & "' and BoreholeNo = '" & sqlText(strHole) & "'"
        commExec(CmdTxt)
        CmdTxt = "delete from reading where SiteCode = '" & sqlText(strSiteCode) & "' and BoreholeNo = '" & sqlText(strHole) & "'"
        commExec(CmdTxt)
    End Sub

    ''' <summary>
    ''' No SND_ASYNC flag is given, so the call plays synchronously and blocks until the file
    ''' finishes.
    ''' </summary>
    Friend Sub myBeep()
        PlaySound(CType("\windows\Lowbatt.wav", Char()), IntPtr.Zero, PlaySoundFlags.SND_FILENAME)

    End Sub

    ''' <summary>
    ''' Both setup forms are created but only the first is shown. The second is kept in frmSetup2 so
    ''' the first can open it later.
    ''' </summary>
    Friend Sub setupSetupForm()
        closeForms()
        frmSetup1 = New FormSet1()
        frmSetup2 = New FormSet2()
        frmSetup1.Show()
    End Sub
    Friend Sub setupUserForm()
        closeForms()
        frmUse1 = New FormUse1()
        frmUse2 = New FormUse2()
        frmUse1.Show()
    End Sub
    Friend Sub setupDumpForm()
        closeForms()
        frmDump = New FormDump()
        frmDump.Show()
    End Sub

    ''' <summary>
    ''' Errors from clearing the cursor or closing the port are ignored, so the forms are always
    ''' closed and the welcome form shown again. blnRedisplay is set before Show so the welcome form
    ''' can tell this is a return visit.
    ''' </summary>
    Friend Sub startAgain()
        Try
            DisableWait() 'if wait not in progress this line is not processed
            closeComms()
        Catch ex As Exception
        End Try
        closeForms()
        blnRedisplay = True
        frmWelcome.Show()

    End Sub

    ''' <summary>
    ''' Each group has its own Try, so a form that is Nothing or already closed does not stop the
    ''' others from closing. Forms in the same group share a Try, so a failure on frmSetup1 skips
    ''' frmSetup2, and a failure closing the port skips both use forms.
    ''' </summary>
    Friend Sub closeForms()
        Try
            frmCal.Close()
        Catch ex As Exception
        End Try
        Try
            frmSetup1.Close()
            frmSetup2.Close()
        Catch ex As Exception
        End Try
        Try
            If commsOpened Then
                closeComms()
            End If
            frmUse1.Close()
            frmUse2.Close()
        Catch ex As Exception
        End Try
        Try
            frmDump.Close()
        Catch ex As Exception
        End Try
        Try
            frmShow.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Filling the list runs the combo's selection event and overwrites strSiteCode. The saved code
    ''' is then used to select the matching entry again. If no entry matches, the selection stays as
    ''' the fill left it. If several match, the last one wins. Selection is still tried when
    ''' build_combo reports failure.
    ''' </summary>
    Friend Function buildSiteList(ByRef cmbBox As ComboBox) As Boolean
        Dim dr As SqlServerCe.SqlCeDataReader
        Dim cmdTxt As String
        Dim i As Short
        Dim mySelectedItem As ComboEntry
        ' Filling the combo runs the form's SelectedIndexChanged, which moves strSiteCode.
        Dim strCurrent As String = strSiteCode
        buildSiteList = True
        cmdTxt = "select SiteCode, SiteName,Boreholes from Site  order by SiteName"
        dr = readData(cmdTxt)
        If Not build_combo(dr, cmbBox) Then
            buildSiteList = False
        End If
        dr.Close()
        If Not (strCurrent Is Nothing OrElse strCurrent = "") Then
            For i = 0 To cmbBox.Items.Count - 1
                mySelectedItem = cmbBox.Items(i)
                If mySelectedItem.elCode = strCurrent Then cmbBox.SelectedIndex = i
            Next
        End If 'finished selecting correct site


    End Function


    ''' <summary>
    ''' A busy loop with no event processing. It keeps the calling thread until the whole-second
    ''' difference between the start time and Now is greater than waitTime.
    ''' </summary>
    Friend Sub wait(ByVal waitTime As Double)
        'this functino is a ridigdly controlled wait processing of form events
        'made necessary by the awkward way multiple forms get processed in a wince app
        Dim started, current As Date
        started = Now
        Do
            current = Now
        Loop Until DateDiff(DateInterval.Second, started, current) > waitTime

    End Sub
    ''' <summary>
    ''' The top bit of the first byte is the sign, and it is cleared in the caller's array. Example:
    ''' bytes 129,2,19,136 give coeff -1, hivalue 1*256+2=258, lovalue 19*256+136=5000, then
    ''' 258+5000/10000=258.5, negated to -258.5, and divided by 10 to give -25.85.
    ''' </summary>
    Friend Function get4BytesFromInput(ByRef ba As Byte(), ByVal iStart As Integer) As Double
        Dim hivalue, lovalue, total As Double
        Dim coeff As Integer = 1
        If ba(iStart) >= 128 Then
            ba(iStart) -= 128
            coeff = -1
        End If

        hivalue = ba(iStart) * 256 + ba(iStart + 1)
        lovalue = ba(iStart + 2) * 256 + ba(iStart + 3)
        total = hivalue + lovalue / 10000
        total = total * coeff
        total /= 10 'because readings in cm/10
        Return (total)

    End Function

    ''' <summary>
    ''' The sign bit is handled as in get4BytesFromInput, and the first byte is then the whole part.
    ''' The next three bytes form a 24-bit fraction scaled by 10^7. Example: bytes 2,1,0,0 give
    ''' 2+65536/10000000=2.0065536.
    ''' </summary>
    Friend Function getFromHiLoMed(ByRef ba As Byte(), ByVal iStart As Integer) As Double
        'assumes iStart points to effectively second word representing LoMid Hi of value
        'assumes ba already constrained to begin at first 1 after socket detection (value of 1 remains as positive sign)
        Dim hivalue, lovalue, midValue, total As Double
        Dim coeff As Integer = 1
        Dim DivFig As Double = 10000000 'to scale readings and allow for values > 65535
        If ba(iStart) >= 128 Then 'how to detect negative flag?
            ba(iStart) -= 128
            coeff = -1
        End If


        hivalue = ba(iStart)  'byte of 1 has been dealt with in above if statement
        midValue = ba(iStart + 1) * 65536
        lovalue = ba(iStart + 2) * 256 + ba(iStart + 3)
        total = hivalue + (midValue + lovalue) / DivFig
        total = total * coeff
        Return (total)

    End Function

    ''' <summary>
    ''' A big-endian unsigned 16-bit value. Example: bytes 1,44 give 1*256+44=300.
    ''' </summary>
    Friend Function getWordFromString2(ByRef ba As Byte(), ByVal intStart As Short) As Double
        'converts from byte array to ascii character upon which we can parseinteger
        Dim bh, bl As Double
        Dim total As Double

        bh = ba(intStart)
        bl = ba(intStart + 1)
        total = bh * 256 + bl

        Return (total)

    End Function
    ''' <summary>
    ''' A value of 32767 maps to 0. Example: 32767+1092.24 gives 1092.24/0.3034=3600, which is 1
    ''' degree, so the result is sin(1°)*500, about 8.73.
    ''' </summary>
    Friend Function convToMM(ByVal dblFig As Double) As Double
        Dim dblAng1, dblAng2 As Double
        dblAng1 = (dblFig - 32767) / 0.3034 'divide by 0.3034 to bring into counts
        dblAng1 /= 3600
        dblAng2 = dblAng1 * Math.PI / 180 ' convert to radians
        convToMM = Math.Sin(dblAng2) * 500

    End Function
    ''' <summary>
    ''' Linear scale. 13106.8 gives 1.0 and 65534 gives 5.0.
    ''' </summary>
    Friend Function convToVolts(ByVal dblFig As Double) As Double
        Return dblFig / 13106.8
    End Function
    Function ASCIItoInteger(ByVal s As String, ByVal istart As Short) As Integer
        Dim retval As Integer
        Return retval
    End Function
    ''' <summary>
    ''' 24-hour time, three spaces, then day, abbreviated month name and four-digit year. The month
    ''' name follows the current culture.
    ''' </summary>
    Friend Function dateToString(ByVal dt As DateTime) As String
        Return dt.ToString("HH:mm:ss   dd MMM yyyy")
    End Function

    ''' <summary>
    ''' Holds one borehole's depth range, interval, A0 direction, units, type and status, keyed by
    ''' SiteCode and BoreholeNo.
    ''' </summary>
    Class Borehole

        Friend StartDepth, EndDepth, Interval As Decimal
        Friend A0Dir, SiteCode As String
        Friend units, status As Char
        Friend BoreholeNo As String
        Friend Operative As String
        Friend Type As String
        Friend currentDir As Short
        Friend Sub New(ByVal s As Decimal, ByVal e As Decimal, ByVal i As Decimal, ByVal A0 As String, _
                       ByVal sc As String, ByVal b As String, ByVal u As Char, ByVal thetype As String, ByVal op As String)
            StartDepth = s
            EndDepth = e
            Interval = i
            A0Dir = A0
            SiteCode = sc
            BoreholeNo = b
            units = u
            Operative = op
            Type = thetype
        End Sub
        ''' <summary>
        ''' Sets only the key. Call read to fill the other fields from the database.
        ''' </summary>
        Friend Sub New(ByVal s As String, ByVal b As String)
            SiteCode = s
            BoreholeNo = b
        End Sub

        ''' <summary>
        ''' Returns True and fills the fields only when the key exists. Otherwise the fields are
        ''' left as they were. The three depth values are read by position, so they must stay the
        ''' first three columns of the select.
        ''' </summary>
        Friend Function read() As Boolean


            Dim dr As SqlServerCe.SqlCeDataReader
            Dim CmdTxt As String
            read = False
            CmdTxt = "select StartDepth, EndDepth, Interval, A0Dir, Units ,Type,ReadOK,CurrentDir from Borehole " & _
                "where SiteCode = '" & sqlText(SiteCode) & "' and BoreholeNo = '" & sqlText(BoreholeNo) & "'"
            dr = readData(CmdTxt)
            'if not found whne dr.read() is executed that is because the 
            ' borehole code is not presentin database and the procedure was called in error
            'program startup reads the quickscan borehole from this codeto ensure that dtab has an entry in borholes db table
            If dr.Read Then
                A0Dir = dr("A0Dir")
                StartDepth = dr.GetDecimal(0)
                EndDepth = dr.GetDecimal(1)
                Interval = dr.GetDecimal(2)
                units = dr("Units")
                Type = dr("Type")
                status = dr("readOK")
                currentDir = dr("CurrentDir")
                read = True
            End If
            dr.Close()
        End Function

    End Class

End Module
