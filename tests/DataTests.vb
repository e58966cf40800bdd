Imports In_Port
Imports In_Port.MiscRoutines
Imports In_Port.DataRoutines

' The data routines on a database built from DB_Inport2.sql.
Public Class DataTests
    ''' <summary>
    ''' Each test starts from a newly built database with one site saved under the shared globals.
    ''' The cProbe value of 77 reappears as the probe serial in the downloaded file.
    ''' </summary>
    Public Sub New()
        FreshDatabase()
        strSiteCode = "T" & Process.GetCurrentProcess().Id
        strSiteName = "Test site"
        strOperator = "Ann"
        intBoreholes = 3
        cProbe = 77
        saveSite("N"c)
    End Sub

    ''' <summary>
    ''' Sets the shared dtReadingsDate along with RDate, so both carry the run's date. As a
    ''' structure, the Reading keeps zero in every field not set here, such as A180Reading and
    ''' B180Reading.
    ''' </summary>
    Private Function NewReading(ByVal hole As String, ByVal seq As Short, ByVal a0 As Short, ByVal b0 As Short, ByVal rdate As Date) As Reading
        Dim r As Reading
        r.Borehole = hole
        r.SeqNo = seq
        r.A0Reading = a0
        r.B0Reading = b0
        r.RDate = dateToString(rdate)
        dtReadingsDate = rdate
        Return r
    End Function

    <Fact>
    Public Sub SiteIsSavedAmendedAndReadBack()
        strSiteName = "Renamed"
        intBoreholes = 5
        saveSite("A"c)
        ' The globals are blanked first, so the asserts below pass only if readSite loads them
        ' from the database. The operator was never changed and comes back as saved.
        strSiteName = ""
        intBoreholes = 0
        Assert.True(readSite(strSiteCode))
        Assert.Equal("Renamed", strSiteName)
        Assert.Equal(5S, intBoreholes)
        Assert.Equal("Ann", strOperator)
        Dim kept As String = strSiteCode
        strSiteCode = "nosuch"
        Assert.False(readSite(strSiteCode))
        strSiteCode = kept
    End Sub

    <Fact>
    Public Sub HoleIsSavedAmendedAndReadBack()
        ' The start depth is given with a comma and reads back as 20.5. The status reads back as
        ' "Y" although the last argument is "N".
        Assert.True(SaveHole("B1", "20,5", "2", "0.5", "N", "M"c, "V", "N"c))
        Dim bh As New Borehole(strSiteCode, "B1")
        Assert.True(bh.read())
        Assert.Equal(20.5D, bh.StartDepth)
        Assert.Equal(0.5D, bh.Interval)
        Assert.Equal("V", bh.Type)
        Assert.Equal("Y"c, bh.status)
        ' Saving the same hole number again amends its row, so the later read sees the new start
        ' depth, type and units.
        SaveHole("B1", "30", "1", "2.0", "E", "E"c, "I", "A"c)
        Assert.True(bh.read())
        Assert.Equal(30D, bh.StartDepth)
        Assert.Equal("I", bh.Type)
        Assert.Equal("E"c, bh.units)
        ' A hole that was never saved reads back False.
        Assert.False(New Borehole(strSiteCode, "B9").read())
    End Sub

    <Fact>
    Public Sub HoleDeletedByItsPaddedNumberTakesItsReadings()
        SaveHole("A1", "10", "9", "1.0", "N", "M"c, "V", "N"c)
        ' deleteHole removes the hole row and the reading saved under it, so both tables end
        ' empty.
        saveReading(NewReading("A1", 1, 5, 6, Now), 0)
        deleteHole("A1")
        Assert.Equal(0L, Query("select count(*) from Borehole"))
        Assert.Equal(0L, Query("select count(*) from Reading"))
    End Sub

    <Fact>
    Public Sub SavingAReadingTwiceUpdatesIt()
        Dim r As Reading = NewReading("B1", 2, 125, 30, New Date(2026, 3, 4, 21, 5, 6))
        ' The second save is for the same hole, sequence number and date, so it updates the one
        ' row. The count stays 1, A180 holds the new value, and RealDate keeps the time down to
        ' the second.
        saveReading(r, 0)
        r.A180Reading = -120
        r.B180Reading = -25
        saveReading(r, 180)
        Assert.Equal(1L, Query("select count(*) from Reading"))
        Assert.Equal(-120, CInt(Query("select A180Reading from Reading where ReadingNo = 2")))
        Assert.Equal(New Date(2026, 3, 4, 21, 5, 6), CDate(Query("select max(RealDate) from Reading")))
    End Sub

    <Fact>
    Public Sub InterruptedRunIsFoundAndDeleted()
        Dim first As Date = New Date(2026, 1, 2, 9, 0, 0)
        ' The reading from the day before is not backed up. The two readings on first are written
        ' both to Reading and to ReadingBackup.
        saveReading(NewReading("B1", 1, 1, 1, first.AddDays(-1)), 0)
        For i As Short = 1 To 2
            Dim r As Reading = NewReading("B1", i, 10, 10, first)
            saveReading(r, 0)
            backupReading(r, 0)
        Next
        ' getInterruptDate returns the backed-up run's date. deleteInterrupted then clears the
        ' backup and that run's two readings, leaving only the day-before reading.
        Assert.Equal(first, CDate(getInterruptDate("B1")))
        deleteInterrupted("B1")
        Assert.Equal(0L, Query("select count(*) from ReadingBackup"))
        Assert.Equal(1L, Query("select count(*) from Reading"))
    End Sub

    <Fact>
    Public Sub CalibrationIsStoredOnlyWhenNewer()
        cUnits = "M"c
        intSamples = 10
        cCalDate = New Date(2025, 5, 6, 14, 30, 0)
        ' Saving the same calibration date twice stores one row. A date a day later adds a second
        ' row, and the newest date is the maximum.
        saveCals()
        saveCals()
        Assert.Equal(1L, Query("select count(*) from Calibration"))
        cCalDate = cCalDate.AddDays(1)
        saveCals()
        Assert.Equal(2L, Query("select count(*) from Calibration"))
        Assert.Equal(cCalDate, CDate(Query("select max(CalDate) from Calibration")))
    End Sub

    <Fact>
    Public Sub ReadingsAreDeletedByModeWithTheirCount()
        Dim r As Reading = NewReading("B1", 1, 1, 1, Now)
        saveReading(r, 0)
        r.SeqNo = 2
        ' The two readings share hole and date but differ in sequence number, so they are two
        ' rows; only number 1 is then marked downloaded.
        saveReading(r, 0)
        commExec("update Reading set Downloaded = 'Y' where ReadingNo = 1")
        ' DL removes only the downloaded row, then ALL removes the one left. Each call reports its
        ' count of 1 between the Deldone1 and Deldone2 texts.
        deleteReadings("DL")
        Assert.Equal(1L, Query("select count(*) from Reading"))
        deleteReadings("ALL")
        Assert.Equal(0L, Query("select count(*) from Reading"))
        Assert.Equal({resMgr.GetString("Deldone1") & "1" & resMgr.GetString("Deldone2"), resMgr.GetString("Deldone1") & "1" & resMgr.GetString("Deldone2")}, Messages)
        ' A count past a Short's range is shown as well.
        commExec("with recursive n(i) as (select 1 union all select i + 1 from n where i < 40000) insert into Reading (SiteCode, ReadingNo, Downloaded) select '" & strSiteCode & "', i, 'Y' from n")
        ' The recursive insert numbers ReadingNo from 1 to 40000, all marked 'Y', so DL takes
        ' every row; 40000 is above 32767, the Short limit.
        deleteReadings("DL")
        Assert.Equal(resMgr.GetString("Deldone1") & "40000" & resMgr.GetString("Deldone2"), Messages.Last())
    End Sub

    <Fact>
    Public Sub DownloadWritesOneFilePerRunAndMarksTheReadings()
        Dim run1 As New Date(2026, 2, 3, 10, 11, 0)
        ' run2 falls a day after run1, so its readings get a file name of their own.
        Dim run2 As Date = run1.AddDays(1)
        ' The files, by the path the program gives them.
        Dim rpp = Function(hole As String, run As Date) "\" & getStorageDeviceName() & "\RPP Files\" & strSiteCode & hole & "1" & run.ToString("yyyyMMddhhmm") & ".rpp"
        ' There is one hole of each type V, H and I. In each, reading 1 has A0 100 and reading 2
        ' has A0 200, with both faces filled in.
        For Each t As String In {"V", "H", "I"}
            SaveHole(t & "1", "20", "19", "1.0", "N" & t, "M"c, t, "N"c)
            For i As Short = 1 To 2
                Dim r As Reading = NewReading(t & "1", i, 100 * i, 30, run1)
                r.A180Reading = -90
                r.B180Reading = -25
                saveReading(r, 180)
            Next
        Next
        Try
            ' ALL writes one file per hole. Header entries 3, 7, 9 and 11 hold the hole, the probe
            ' serial from cProbe, the start depth and the increment. From entry 19 the readings go
            ' deepest first: reading 2 at +19.0 comes before reading 1 at +20.0.
            downloadReadings("ALL")
            Dim v As String() = File.ReadAllLines(rpp("V1", run1))
            Assert.Equal("HOLE # = V1", v(3))
            Assert.Equal("PROBE SER # = 77", v(7))
            Assert.Equal("START DEPTH = 20", v(9))
            Assert.Equal("INCREMENT = 1", v(11))
            Assert.Equal({"+19.0   A0    200   B0     30", "      A180    -90 B180    -25", "+20.0   A0    100   B0     30"}, v.Skip(19).Take(3))
            Assert.Equal({"+19.0   A0    200   B0      0", "      A180    -90 B180      0"}, File.ReadAllLines(rpp("H1", run1)).Skip(19).Take(2))
            Assert.Equal({"+19.0   A0    200   B0      0", "      A180   -200 B180      0"}, File.ReadAllLines(rpp("I1", run1)).Skip(19).Take(2))
            Assert.Equal(0L, Query("select count(*) from Reading where Downloaded = 'N'"))

            ' With run1's file removed and a reading added on run2, NEW writes run2's file only.
            ' run1's readings are already marked and are not written again.
            File.Delete(rpp("V1", run1))
            saveReading(NewReading("V1", 1, 7, 7, run2), 0)
            downloadReadings("NEW")
            Assert.False(File.Exists(rpp("V1", run1)))
            Assert.True(File.Exists(rpp("V1", run2)))
        Finally
            ' File.Delete raises no error for a file that is not there, so every path is cleared
            ' whatever point the test reached.
            For Each f As String In {rpp("V1", run1), rpp("H1", run1), rpp("I1", run1), rpp("V1", run2)}
                File.Delete(f)
            Next
        End Try
    End Sub
End Class
