' Stores boreholes and inclinometer readings for the current site in a SQL Server Compact database
' on the storage card, and exports them as .rpp text files. One shared connection and command
' serve every query, built by concatenating SQL text with string literals passed through sqlText;
' readData and commExec are the two entry points that all other routines use. downloadReadings
' drives the export: for each borehole flagged ReadOK = 'Y' it fetches readings, hands them to
' writeDataFile, which opens files through writeHeader, and then flags them Downloaded.
' saveReading, backupReading, clearBackup and deleteInterrupted keep a ReadingBackup table that
' lets an unfinished reading set be found and removed. connOpen must run before any query.
Imports System.Data.SqlServerCe

Module DataRoutines
    ''' <summary>
    ''' Set by connOpen and cleared by connClose; objCmd is bound to it on open, so every statement
    ''' in the module runs on this one connection.
    ''' </summary>
    Dim objConn As SqlCeConnection
    Dim objCmd As New SqlCeCommand
    ''' <summary>
    ''' Holds whichever reader readData returned last, so callers that keep a reader in their own
    ''' variable still share it with this field.
    ''' </summary>
    Dim drCE As SqlCeDataReader
    ''' <summary>
    ''' Current .rpp output file; writeHeader closes and replaces it for each new reading set, and
    ''' writeDataFile closes it after the last row.
    ''' </summary>
    Dim aFile As System.IO.StreamWriter
    ''' <summary>
    ''' lastDate and lastHole remember the previous exported row so writeDataFile can tell when a
    ''' new set starts; iHoleFileNo numbers the files written for one hole.
    ''' </summary>
    Dim lastDate As Date = Date.Parse("Jan 1,1900")
    Dim lastHole As String = ""
    Dim iHoleFileNo As Short = 0
    ''' <summary>
    ''' Fixed US culture so the RealDate text written by saveReading and backupReading does not
    ''' follow the device's regional settings.
    ''' </summary>
    Dim cultureUS As New System.Globalization.CultureInfo("en-US", False)
    Dim storageDevice As String = ""
    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; Nothing is returned as is and then concatenates as empty text.
    ''' </summary>
    Private Function sqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Chooses SD Card when that folder exists at the root, otherwise Storage Card without checking
    ''' it. The name comes back without a leading backslash: connOpen uses it that way, while
    ''' writeHeader adds one.
    ''' </summary>
    Friend Function getStorageDeviceName() As String
        Dim tmp As String = ""
        If System.IO.Directory.Exists("\SD Card") = True Then
            tmp = "SD Card"
        Else
            tmp = "Storage Card"
        End If
        Return tmp
    End Function
    ''' <summary>
    ''' Runs one non-query on the shared command and returns its affected-row count. When the text
    ''' starts with exactly lowercase alter table, the current probe's Calibration row is then
    ''' touched: stamped with LastCalMessage = getdate() if one exists, otherwise inserted from the
    ''' module's Aplus and Aminus coefficients with operator XX, zero samples and LastCalMessage
    ''' 1-1-1970. The statement must be at least 11 characters long, because Substring(0, 11) throws
    ''' on shorter text.
    ''' </summary>
    Friend Function commExec(ByVal commString As String) As Integer
        Dim iRecords As Integer
        Dim iCalCount As Short
        objCmd.CommandText = commString
        Try
            ' The returned count is from this first statement only.
            iRecords = objCmd.ExecuteNonQuery
            If commString.Substring(0, 11) = "alter table" Then
                ' The count decides between updating the probe's existing calibration rows and
                ' inserting a first one.
                objCmd.CommandText = "select count(*) from Calibration where ProbeNo = " & cProbe
                drCE = objCmd.ExecuteReader
                drCE.Read()
                iCalCount = CShort(drCE.Item(0))
                drCE.Close()
                If iCalCount > 0 Then
                    objCmd.CommandText = "update calibration set LastCalMessage = getdate() where ProbeNo = " & cProbe
                Else
                    objCmd.CommandText = "insert into calibration " & _
                        "(ProbeNo," & _
                        "Operator," & _
                        "Samples," & _
                        "Units," & _
                        "CalDate," & _
                        "AplusP0," & _
                        "AplusP1," & _
                        "AplusP2," & _
                        "AplusP3," & _
                        "AplusP4," & _
                        "AplusC0," & _
                        "AplusC1," & _
                        "AplusC2," & _
                        "AplusC3," & _
                        "AplusC4," & _
                        "AminusP0," & _
                        "AminusP1," & _
                        "AminusP2," & _
                        "AminusP3," & _
                        "AminusP4," & _
                        "AminusC0," & _
                        "AminusC1," & _
                        "AminusC2," & _
                        "AminusC3," & _
                        "AminusC4," & _
                        "A0Offset," & _
                        "LastCalMessage" & _
                    ") values (" & _
                    cProbe & "," & _
                    "'" & "XX" & "'," & _
                    0 & "," & _
                    "''," & _
                    "getdate()," & _
                    AplusP0 & "," & _
                    AplusP1 & "," & _
                    AplusP2 & "," & _
                    AplusP3 & "," & _
                    AplusP4 & "," & _
                    AplusC0 & "," & _
                    AplusC1 & "," & _
                    AplusC2 & "," & _
                    AplusC3 & "," & _
                    AplusC4 & "," & _
                    AminusP0 & "," & _
                    AminusP1 & "," & _
                    AminusP2 & "," & _
                    AminusP3 & "," & _
                    AminusP4 & "," & _
                    AminusC0 & "," & _
                    AminusC1 & "," & _
                    AminusC2 & "," & _
                    AminusC3 & "," & _
                    AminusC4 & "," & _
                    A0Offset & "," & _
                    "'1-1-1970')"
                End If
                objCmd.ExecuteNonQuery()
            End If
            commExec = iRecords
        Catch sqlE As SqlCeException
            ' Any SQL error is swallowed for alter table statements, including one from the
            ' calibration count, update or insert after it, and commExec then returns 0. For other
            ' statements the text is shown and a plain Exception is thrown carrying the SQL
            ' error's inner exception rather than the SQL error itself; non-SQL exceptions pass
            ' through unchanged.
            If commString.Substring(0, 11) <> "alter table" Then
                MessageBox.Show(commString)
                Throw New Exception("Error in CommExec!", sqlE.InnerException)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Closes and drops the shared connection, ignoring any error such as there being no open
    ''' connection; the Boolean result is never assigned, so it stays False.
    ''' </summary>
    Friend Function connClose() As Boolean
        Try
            objConn.Close()
            objConn = Nothing
        Catch e As Exception
        End Try
    End Function
    ''' <summary>
    ''' Opens DB_Inport2.sdf on the card chosen by getStorageDeviceName and binds objCmd to it. A
    ''' SQL CE failure only shows the native error number and leaves objCmd without the new
    ''' connection; the result stays False either way.
    ''' </summary>
    Friend Function connOpen() As Boolean
        Try
            objConn = New SqlCeConnection("Data Source = " & getStorageDeviceName() & "\DB_Inport2.sdf")

            objConn.Open()
            objCmd.Connection = objConn
        Catch sqlE As SqlCeException
            MessageBox.Show(sqlE.NativeError.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Selects the given probe's calibration rows whose CalDate equals that probe's latest CalDate,
    ''' so several rows sharing the latest date all come back.
    ''' </summary>
    Friend Function connReadCals(ByVal intProbeId As Short) As Boolean
        objCmd.CommandText = "select ProbeNo, " & _
            "A0, " & _
            "B0, " & _
            "Aplus30, " & _
            "Bplus30, " & _
            "Aminus30, " & _
            "Bminus30, " & _
            "Units," & _
            "CalDate," & _
            "Operator" & _
            " from Calibration where ProbeNo = " & intProbeId.ToString & _
            " and CalDate in (Select max(CalDate) from Calibration where ProbeNo = " & intProbeId.ToString & ")"
        drCE = objCmd.ExecuteReader
        Dim Ok As Boolean = False
        Dim iProbe As Short
        While drCE.Read
            iProbe = CShort(drCE.Item(0))
        End While
        drCE.Close()
        Return Ok
    End Function
    ''' <summary>
    ''' Exports the current site: looks up its name, then for each borehole with ReadOK = 'Y' builds
    ''' a Borehole, writes its readings to .rpp files and marks them downloaded. strMode ALL exports
    ''' every reading; other values export only rows with Downloaded = 'N'. The site must exist in
    ''' Site, since the first Read result is not checked before SiteName is read.
    ''' </summary>
    Friend Function downloadReadings(ByVal strMode As String) As Boolean
        Dim drReadings As SqlCeDataReader
        Dim drHoles As SqlCeDataReader
        Dim commString As String
        Dim theSite As String
        commString = " select SiteName from Site where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "'"
        drCE = readData(commString)
        drCE.Read()
        theSite = CStr(drCE.Item("SiteName"))
        drCE.Close()
        commString = "select BoreholeNo,StartDepth,EndDepth,Interval,A0Dir,Units,Type,Operator from Borehole where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "' and ReadOK='Y'"
        drHoles = readData(commString)
        Dim Bhole As MiscRoutines.Borehole
        While drHoles.Read
            ' StartDepth, EndDepth and Interval are read by position 1 to 3 with GetDecimal, so
            ' those columns must hold decimals; the other fields are read by name.
            Bhole = New MiscRoutines.Borehole(drHoles.GetDecimal(1), drHoles.GetDecimal(2), drHoles.GetDecimal(3), CStr(drHoles.Item("A0Dir")), _
            MiscRoutines.strSiteCode, _
            CStr(drHoles.Item("BoreholeNo")), _
            CChar(drHoles.Item("Units")), _
            CStr(drHoles.Item("Type")), _
            CStr(drHoles.Item("Operator")))
            ' drHoles stays open while getReadings and markReadings reuse objCmd for their own
            ' statements.
            drReadings = getReadings(Bhole.BoreholeNo, strMode)
            writeDataFile(theSite, Bhole, drReadings)
            ' Marking happens only after writeDataFile has returned for this hole.
            markReadings(Bhole.BoreholeNo, strMode)
            Bhole = Nothing
            drReadings.Close()
        End While
        drHoles.Close()
    End Function
    ''' <summary>
    ''' Only NEW and ALL build a statement. NEW flags the hole's readings still at Downloaded = 'N',
    ''' while ALL re-flags every reading of the hole; both are limited by the subquery to holes of
    ''' the site that are still ReadOK = 'Y'.
    ''' </summary>
    Friend Sub markReadings(ByVal strTheHole As String, ByVal strMode As String)
        Dim commString As String

        Select Case strMode
            Case "NEW"
                commString = "Update Reading set Downloaded = 'Y'" & _
                        "where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "' " & _
                        "and Downloaded = 'N' " & _
                        "and BoreholeNo='" & sqlText(strTheHole) & "'" & _
                        " and boreholeno in (select boreholeno from borehole where sitecode='" & sqlText(MiscRoutines.strSiteCode) & "' and ReadOK='Y')"
            Case "ALL"
                commString = "Update Reading set Downloaded = 'Y'" & _
                        "where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "' " & _
                        "and BoreholeNo='" & sqlText(strTheHole) & "'" & _
                        " and boreholeno in (select boreholeno from borehole where sitecode='" & sqlText(MiscRoutines.strSiteCode) & "' and ReadOK='Y')"
        End Select
        commExec(commString)
    End Sub
    ''' <summary>
    ''' DL removes only the site's readings already flagged Downloaded = 'Y', and ALL removes every
    ''' reading of the site; the count from commExec is shown between two resource strings.
    ''' </summary>
    Friend Sub deleteReadings(ByVal strMode As String)
        Dim just_deleted As Integer
        Dim commString As String
        Select Case strMode
            Case "DL"
                commString = "Delete from Reading where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "' and Downloaded = 'Y'"
            Case "ALL"
                commString = "Delete from Reading where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "'"

        End Select
        just_deleted = commExec(commString)
        MessageBox.Show(MiscRoutines.resMgr.GetString("Deldone1") & just_deleted & MiscRoutines.resMgr.GetString("Deldone2"))
    End Sub

    ''' <summary>
    ''' Returns an open reader over the hole's readings whose RealDate is 1 to 7 days before today;
    ''' a reading from yesterday gives datediff 1 and is included, one from today gives 0 and is
    ''' left out. Rows come newest date first, then highest ReadingNo first; the caller closes the
    ''' reader.
    ''' </summary>
    Friend Function getLastReadingSet(ByVal strHole As String) As SqlCeDataReader
        Dim commString As String
        commString = "select ProbeNo,ReadingNo,A0Reading,A180Reading,B0Reading,B180Reading,ReadingDate,Operator,RealDate from Reading " & _
        "where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "' and BoreholeNo = '" & sqlText(strHole) & "' " & _
        "and datediff(dd,RealDate,getdate())<=7 and datediff(dd,RealDate,getdate())>0 order by RealDate desc,ReadingNo desc"

        getLastReadingSet = readData(commString)
    End Function

    ''' <summary>
    ''' When the hole has no readings, max() yields DBNull, CStr throws and an empty string is
    ''' returned instead.
    ''' </summary>
    Friend Function getLatestReadingDate(ByVal strHole As String) As String
        Dim commString As String
        commString = "Select max(readingdate) from reading where SiteCode = '" & _
            sqlText(MiscRoutines.strSiteCode) & "' and BoreholeNo = '" & sqlText(strHole) & "' "
        drCE = readData(commString)
        drCE.Read()
        Dim strLatest As String
        Try
            strLatest = CStr(drCE.Item(0))
        Catch ex As Exception
            strLatest = ""
        End Try

        drCE.Close()
        getLatestReadingDate = strLatest


    End Function
    ''' <summary>
    ''' ALL returns every reading of the hole; any other mode returns only rows still Downloaded =
    ''' 'N'. Ordering by ReadingDate ascending keeps each set's rows together for writeDataFile,
    ''' with ReadingNo descending inside one date; the column order is relied on by position there.
    ''' </summary>
    Friend Function getReadings(ByVal strHole As String, ByVal strMode As String) As SqlCeDataReader
        Dim commString As String

        If strMode = "ALL" Then
            commString = "select ProbeNo," & _
                            "ReadingNo," & _
                            "Temperature," & _
                            "ReadingDate," & _
                            "Operator," & _
                            "A0Reading," & _
                            "A180Reading," & _
                            "B0Reading," & _
                            "B180Reading" & _
                        " from Reading where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & _
                        "' and BoreholeNo = '" & sqlText(strHole) & _
                        "' order by ReadingDate,ReadingNo Desc"
        Else
            commString = "select ProbeNo," & _
                            "ReadingNo," & _
                            "Temperature," & _
                            "ReadingDate," & _
                            "Operator," & _
                            "A0Reading," & _
                            "A180Reading," & _
                            "B0Reading," & _
                            "B180Reading" & _
                        " from Reading where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & _
                        "' and BoreholeNo = '" & sqlText(strHole) & _
                        "' and Downloaded='N'" & _
                        " order by ReadingDate,ReadingNo Desc"
        End If

        getReadings = readData(commString)
    End Function

    ''' <summary>
    ''' Runs a query on the shared command and returns the open reader, also kept in drCE; the
    ''' caller must close it before it is dropped.
    ''' </summary>
    Friend Function readData(ByVal strComm As String) As SqlCeDataReader
        objCmd.CommandText = strComm
        drCE = objCmd.ExecuteReader
        Return drCE
    End Function

    ''' <summary>
    ''' NorA = N inserts a new borehole for the site with ReadOK = 'Y' and CurrentDir 0; any other
    ''' value updates the existing hole's fields instead. Depths and interval arrive as text, and
    ''' decimal commas are turned into points first, e.g. 0,5 becomes 0.5, before being written as
    ''' quoted literals. A SqlCeException caught here is shown and gives False.
    ''' </summary>
    Friend Function SaveHole(ByVal B_no As String, ByVal strStart As String, ByVal strEnd As String, ByVal strInt As String, ByVal strA0Dir As String, ByVal chUnits As Char, ByVal strType As String, ByVal NorA As Char) As Boolean
        strInt = strInt.Replace(",", ".")
        strStart = strStart.Replace(",", ".")
        strEnd = strEnd.Replace(",", ".")
        Dim strComm As String
        Try
            If NorA = "N" Then
                strComm = "insert into Borehole (SiteCode,BoreholeNo, StartDepth,EndDepth,Interval,A0Dir,Units,Operator,Type,ReadOK,CurrentDir) values ('" & sqlText(MiscRoutines.strSiteCode) & _
        "','" & sqlText(B_no) & _
        "','" & sqlText(strStart) & _
        "','" & sqlText(strEnd) & _
        "','" & sqlText(strInt) & _
        "','" & sqlText(strA0Dir) & _
        "','" & sqlText(chUnits) & _
        "','" & sqlText(MiscRoutines.strOperator) & "' , '" & sqlText(strType) & "','Y',0)"
            Else
                strComm = "Update Borehole set StartDepth = '" & sqlText(strStart) & _
                      "', EndDepth = '" & sqlText(strEnd) & _
                      "', Interval = '" & sqlText(strInt) & _
                      "', A0Dir = '" & sqlText(strA0Dir) & _
                      "', Units = '" & sqlText(chUnits) & _
                      "', Operator = '" & sqlText(MiscRoutines.strOperator) & "' " & _
                      ",Type = '" & sqlText(strType) & _
                      "' where BoreholeNo = '" & sqlText(B_no) & _
                      "' and SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "'"
            End If
            commExec(strComm)
            SaveHole = True
        Catch sqlE As data.SqlServerCe.SqlCeException
            MessageBox.Show(sqlE.Message)
            SaveHole = False
        End Try

    End Function

    ''' <summary>
    ''' Upserts one reading keyed by site, probe cProbe, hole, ReadingNo and ReadingDate: it counts
    ''' matching rows, inserts with Downloaded = 'N' when there are none, and otherwise overwrites
    ''' the four readings and the temperature. RealDate is the shared dtReadingsDate formatted with
    ''' the US culture.
    ''' </summary>
    Friend Function saveReading(ByRef thisReading As MiscRoutines.Reading, ByVal strDir As String) As Boolean

        Dim dtTheDate As String = MiscRoutines.dtReadingsDate.ToString(cultureUS.DateTimeFormat)
        Dim commString As String
        Try
            commString = "select count(*) from Reading where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & _
                "' and ProbeNo = " & cProbe & _
                " and BoreholeNo = '" & sqlText(thisReading.Borehole) & _
                "' and ReadingNo = " & thisReading.SeqNo & _
                " and ReadingDate = '" & sqlText(thisReading.RDate) & "'"
            Dim inRecord As Short
            drCE = readData(commString)
            drCE.Read()
            inRecord = CShort(drCE.Item(0))
            drCE.Close()
            If inRecord = 0 Then
                commString = "Insert into Reading " & _
                "(SiteCode, ProbeNo, BoreholeNo,ReadingNo, A0Reading,A180Reading,B0Reading,B180Reading, Temperature,ReadingDate,Operator,Downloaded,RealDate)" & _
                 " Values ('" & sqlText(MiscRoutines.strSiteCode) & _
                 "', " & cProbe & ",'" & _
                sqlText(thisReading.Borehole) & "'," & _
                thisReading.SeqNo & "," & _
                thisReading.A0Reading & "," & _
                thisReading.A180Reading & "," & _
                thisReading.B0Reading & "," & _
                thisReading.B180Reading & "," & _
                thisReading.Temp & ",'" & _
                sqlText(thisReading.RDate) & "','" & _
                sqlText(MiscRoutines.strOperator) & "','N','" & _
                sqlText(dtTheDate) & "')"
            Else
                commString = "Update Reading set A0Reading = " & _
                    thisReading.A0Reading & ", A180Reading = " & _
                    thisReading.A180Reading & ", B0Reading = " & _
                    thisReading.B0Reading & ", B180Reading = " & _
                    thisReading.B180Reading & ", Temperature = " & _
                    thisReading.Temp & "where SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & _
                    "' and ProbeNo = " & cProbe & _
                    " and BoreholeNo = '" & sqlText(thisReading.Borehole) & _
                    "' and ReadingNo = " & thisReading.SeqNo & _
                    " and ReadingDate = '" & sqlText(thisReading.RDate) & "'"
            End If
            Try
                commExec(commString)
            Catch mainEx As Exception
                Throw New Exception("Error on saving", mainEx)
            End Try
        Catch genEx As Exception
            ' An exception without an inner exception, such as one from the count query, is
            ' wrapped as Error on checking reading; one that already carries an inner exception,
            ' such as the Error on saving wrapper, is rebuilt with the same message and inner
            ' exception.
            If genEx.InnerException Is Nothing Then
                Throw New Exception("Error on checking reading", genEx)
            Else
                Throw New Exception(genEx.Message, genEx.InnerException)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies the reading into ReadingBackup with the same key fields and RealDate as saveReading
    ''' but no Downloaded flag; getInterruptDate later reads these rows to find a set that was not
    ''' finished.
    ''' </summary>
    Friend Function backupReading(ByRef thisReading As MiscRoutines.Reading, ByVal strDir As String) As Boolean
        Dim dtTheDate As String = MiscRoutines.dtReadingsDate.ToString(cultureUS.DateTimeFormat)
        Dim commString As String
        commString = "Insert into ReadingBackup " & _
        "(SiteCode, ProbeNo, BoreholeNo,ReadingNo, A0Reading,A180Reading,B0Reading,B180Reading, Temperature,ReadingDate,Operator,RealDate)" & _
         " Values ('" & sqlText(MiscRoutines.strSiteCode) & _
         "', " & cProbe & ",'" & _
        sqlText(thisReading.Borehole) & "'," & _
        thisReading.SeqNo & "," & _
        thisReading.A0Reading & "," & _
        thisReading.A180Reading & "," & _
        thisReading.B0Reading & "," & _
        thisReading.B180Reading & "," & _
        thisReading.Temp & ",'" & _
        sqlText(thisReading.RDate) & "','" & _
        sqlText(MiscRoutines.strOperator) & "','" & _
        sqlText(dtTheDate) & "')"

        Try
            commExec(commString)
        Catch mainEx As Exception
            Throw New Exception("Error on saving", mainEx)
        End Try

    End Function

    ''' <summary>
    ''' Matches on site, hole and ReadingNo only, so it removes backup rows with that ReadingNo for
    ''' any probe or date.
    ''' </summary>
    Friend Sub clearBackup(ByVal theReading As MiscRoutines.Reading)
        Dim strcomm As String
        strcomm = "delete from ReadingBackup where siteCode='" & _
                  sqlText(MiscRoutines.strSiteCode) & "' and BoreholeNo = '" & _
                  sqlText(theReading.Borehole) & "' and ReadingNo = " & _
                  theReading.SeqNo
        commExec(strcomm)
    End Sub

    ''' <summary>
    ''' Deletes every Reading of the hole that carries the backed-up ReadingDate, then empties the
    ''' hole's backup rows; the date must be fetched first, because the second delete removes the
    ''' rows it comes from.
    ''' </summary>
    Friend Sub deleteInterrupted(ByVal strHole As String)
        Dim strcomm As String
        Dim theBackupDate As String = getInterruptDate(strHole)
        strcomm = "delete from reading where Sitecode = '" & _
                sqlText(MiscRoutines.strSiteCode) & _
                "' and BoreholeNo = '" & sqlText(strHole) & _
                "' and ReadingDate = '" & sqlText(theBackupDate) & "'"
        commExec(strcomm)
        strcomm = "delete from readingbackup where Sitecode='" & _
                  sqlText(MiscRoutines.strSiteCode) & "' and BoreholeNo='" & sqlText(strHole) & "'"
        commExec(strcomm)
    End Sub

    ''' <summary>
    ''' Returns ReadingDate from the first ReadingBackup row the query yields for the hole; when
    ''' there are none, Read returns False and the item access throws.
    ''' </summary>
    Friend Function getInterruptDate(ByVal strHole As String) As String
        Dim drBackup As SqlCeDataReader
        Dim strcomm As String
        Dim exitDate As String
        strcomm = "select readingdate from ReadingBackup where SiteCode = '" & _
                  sqlText(MiscRoutines.strSiteCode) & "' and BoreholeNo = '" & _
                  sqlText(strHole) & "'"
        drBackup = readData(strcomm)
        drBackup.Read()
        exitDate = CStr(drBackup.Item("ReadingDate"))
        drBackup.Close()
        drBackup = Nothing
        Return exitDate
    End Function


    ''' <summary>
    ''' Sets ReadOK and currentDir for one hole of the site; downloadReadings and markReadings
    ''' consider only holes with ReadOK = 'Y'. Errors, including those commExec rethrows, are shown
    ''' and not passed on.
    ''' </summary>
    Friend Sub setBHoleStatus(ByVal chStatus As Char, ByVal B_no As String, ByVal dir As Short)
        Dim commString As String
        commString = "Update Borehole set ReadOK = '" & sqlText(chStatus) & "',currentDir=" & dir & " where BoreholeNo = '" & _
         sqlText(B_no) & "' and SiteCode = '" & sqlText(MiscRoutines.strSiteCode) & "'"
        Try
            commExec(commString)
        Catch ex As Exception
            MessageBox.Show("Error on borehole " & B_no & " - " & ex.Message)
        End Try

    End Sub

    Friend Function writeDataFile(ByVal strSite As String, ByRef bHole As MiscRoutines.Borehole, ByRef drReadings As SqlCeDataReader) As Boolean

        Dim strDataLine1 As String
        Dim strDataLine2 As String

        ' Sets the shared probe type, which keeps this hole's value after the call returns.
        MiscRoutines.strProbeType = bHole.Type

        Select Case MiscRoutines.strProbeType
            Case "H", "V", "I"
                ' Depth is left-aligned in five places with one decimal, and readings are
                ' right-aligned in seven; depth 20, A0 123 and B0 -45 give +20.0   A0    123   B0
                ' -45.
                strDataLine1 = "+{0,-5:##0.0}  A0{1,7}   B0{2,7}"
                strDataLine2 = "      A180{0,7} B180{1,7}"
        End Select

        ' Resets the change detectors for each hole, so that for any non-empty BoreholeNo the
        ' first row calls writeHeader, which then starts the file ordinal at 1.
        lastDate = "00:00:00   01 Jan 1900"
        lastHole = ""
        iHoleFileNo = 0

        Dim decStations As Decimal
        Dim opDepth As Decimal
        Dim iA0 As Short
        Dim iA180 As Short
        Dim iB0 As Short
        Dim iB180 As Short
        Dim readingOperator As String
        Do While drReadings.Read
            ' bHole does not change within this call, so after the first row only a change in
            ' ReadingDate starts a new file.
            If drReadings.Item("ReadingDate") <> lastDate Or bHole.BoreholeNo <> lastHole Then
                readingOperator = CStr(drReadings.Item("Operator"))
                writeHeader(strSite, bHole, CShort(drReadings.Item("ProbeNo")), CStr(drReadings.Item("ReadingDate")), readingOperator)
                ' lastHole is updated after writeHeader, so writeHeader still compares against the
                ' previous hole when deciding whether to restart its ordinal.
                lastDate = CDate(drReadings.Item("ReadingDate"))
                lastHole = bHole.BoreholeNo
            End If

            With bHole
                ' The station count includes both ends. Example: StartDepth 20, EndDepth 2 and
                ' Interval 2 give (20 - 2) / 2 + 1 = 10.
                decStations = ((.StartDepth - .EndDepth) / .Interval) + 1

                Try
                    ' ReadingNo 1 maps to StartDepth and ReadingNo decStations maps to EndDepth. In the
                    ' example, ReadingNo 1 gives (10 - 1) * 2 + 2 = 20 and ReadingNo 10 gives 2.
                    ' On failure opDepth keeps the previous row's value.
                    opDepth = ((decStations - drReadings.Item("ReadingNo")) * .Interval) + .EndDepth
                Catch ex As Exception
                    MessageBox.Show("1 - " & ex.Message)
                End Try
            End With

            ' These take columns by position from getReadings. Columns 5 to 8 are A0Reading,
            ' A180Reading, B0Reading and B180Reading; changing that select list shifts them.
            iA0 = drReadings.Item(5)
            iA180 = drReadings.Item(6)
            iB0 = drReadings.Item(7)
            iB180 = drReadings.Item(8)
            Select Case MiscRoutines.strProbeType
                Case "V"
                    aFile.WriteLine(strDataLine1, opDepth, iA0, iB0)
                    aFile.WriteLine(strDataLine2, iA180, iB180)
                Case "H"
                    aFile.WriteLine(strDataLine1, opDepth, iA0, 0)
                    aFile.WriteLine(strDataLine2, iA180, 0)
                Case "I"
                    aFile.WriteLine(strDataLine1, opDepth, iA0, 0)
                    aFile.WriteLine(strDataLine2, iA0 * -1, 0)
            End Select


        Loop

        Try
            aFile.Close()
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Closes the previous file and opens a new .rpp file named from site code, hole number, the
    ''' per-hole ordinal and the reading time in yyyyMMddhhmm form, then writes the key = value
    ''' header followed by two blank lines. The ordinal restarts at 1 when the hole differs from
    ''' lastHole, so callers must update lastHole only after this call.
    ''' </summary>
    Friend Sub writeHeader(ByVal strSite As String, ByRef bHole As MiscRoutines.Borehole, ByVal iProbe As Short, ByVal rDate As String, ByVal strOp As String)
        'update the file ordinal
        If bHole.BoreholeNo <> lastHole Then
            iHoleFileNo = 0
        End If
        iHoleFileNo += 1


        'close existing file if it exists
        Try
            aFile.Close()
        Catch ex As Exception
        End Try


        ' CreateDirectory does nothing when the folder already exists, so this runs safely for
        ' every file.
        IO.Directory.CreateDirectory("\" & getStorageDeviceName() & "\RPP Files")
        'open file for output
        aFile = New System.IO.StreamWriter("\" & getStorageDeviceName() & "\RPP Files\" & _
        MiscRoutines.strSiteCode & _
        bHole.BoreholeNo & _
        iHoleFileNo.ToString & _
        Date.Parse(rDate).ToString("yyyyMMddhhmm") & _
        ".rpp")

        'write the file header


        aFile.WriteLine("TIME = " & rDate)
        aFile.WriteLine("DIGITILT/SPIRAL = D")
        aFile.WriteLine("ENGLISH/METRIC = " & bHole.units)
        aFile.WriteLine("HOLE # = " & bHole.BoreholeNo)
        aFile.WriteLine("PROJECT = " & MiscRoutines.strSiteCode)
        aFile.WriteLine("JOB DESC = " & strSite)
        aFile.WriteLine("DIR CODE = " & bHole.A0Dir)
        aFile.WriteLine("PROBE SER # = " & iProbe.ToString)
        aFile.WriteLine("OPERATOR = " & strOp)
        aFile.WriteLine("START DEPTH = " & bHole.StartDepth.ToString)
        aFile.WriteLine("END DEPTH = " & bHole.EndDepth.ToString)
        ' Interval is written with at most one decimal, e.g. 0.5 as 0.5 and 2 as 2.
        aFile.WriteLine("INCREMENT = " & bHole.Interval.ToString("#0.#"))


        ' The constant depends only on units: holes with units M get one value whatever their
        ' Interval, and all others get the other value.
        If bHole.units = "M" Then
            If bHole.Interval = 1 Then
                aFile.WriteLine("INSTR CONST = 50000")
            Else
                aFile.WriteLine("INSTR CONST = 50000")
            End If
        Else
            aFile.WriteLine("INSTR CONST = 24000")
        End If

        ' Rotation corrections are always written as zero to four places, 0.0000.
        aFile.WriteLine("ROTATIONAL CORR A = " & 0.ToString("0.0000"))
        aFile.WriteLine("ROTATIONAL CORR B = " & 0.ToString("0.0000"))
        aFile.WriteLine("SENSITIVITY FACTOR A = +0")
        aFile.WriteLine("SENSITIVITY FACTOR B = +0")

        aFile.WriteLine("")
        aFile.WriteLine("")

    End Sub

End Module
