' Plots, for one borehole, how far each reading row of the newest set has moved from the set
' before it, with face A on Chart1 and face B on Chart2. Load takes the hole name and calls
' showHole. showHole resets and styles both charts, runs buildData for face A, and then sets the
' axis bounds. buildData reads rows through getData, which finds the newest RealDate, loads the
' Borehole record that setDepth uses, and returns the readings. The fields rDate, arThis and
' arPrev carry state from one buildData run to the next.
Imports C1.Win.C1Chart
Imports System.Data.SqlServerCe

Public Class FormShow
    Dim strHole As String
    Dim series1 As ChartDataSeries
    Dim series2 As ChartDataSeries
    Dim series3 As ChartDataSeries
    Dim series4 As ChartDataSeries
    Dim dscoll1 As ChartDataSeriesCollection
    Dim dscoll2 As ChartDataSeriesCollection
    Dim strComm As String
    Dim strDate As String
    Dim rDate As Date
    ''' <summary>
    ''' These hold one value per row for the newest set (arThis) and the previous set (arPrev), in
    ''' slots 0 to 500. arThis is shortened during face A and stays that length for face B, because
    ''' nothing redeclares it between the two runs.
    ''' </summary>
    Dim arThis(500) As Decimal
    Dim arPrev(500) As Decimal
    ''' <summary>
    ''' When this is not empty, buildData writes face B depths into Chart1's series rather than
    ''' Chart2's.
    ''' </summary>
    Dim strEnlarge As String = ""
    ''' <summary>
    ''' Only getData clears this, when the hole has no readings at all.
    ''' </summary>
    Dim blnDataGood As Boolean = True
 
    Private Sub FormShow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' strHoleToShow is read only here; every later query uses strHole.
        strHole = strHoleToShow
        showHole()
    End Sub
    Private Sub showHole()
        Chart1.Reset()

        Chart1.ChartGroups(0).ChartType = 0
        dscoll1 = Chart1.ChartGroups(0).ChartData.SeriesList
        dscoll1.Clear()

        series1 = dscoll1.AddNewSeries
        series2 = dscoll1.AddNewSeries

        ' Room is reserved for 500 points because buildData writes them by index; it then cuts
        ' Length down to the rows it actually plotted.
        series1.PointData.Length = 500
        series2.PointData.Length = 500

        series1.SymbolStyle.Color = Color.DarkBlue
        series1.LineStyle.Pattern = LinePatternEnum.Solid
        series1.LineStyle.Thickness = 1
        series1.LineStyle.Color = Color.DarkBlue
        series1.SymbolStyle.Shape = SymbolShapeEnum.Box
        series1.SymbolStyle.Size = 3


        series2.SymbolStyle.Color = Color.Crimson
        series2.LineStyle.Pattern = LinePatternEnum.Solid
        series2.LineStyle.Thickness = 1
        series2.LineStyle.Color = Color.Crimson
        series2.SymbolStyle.Shape = SymbolShapeEnum.None
        series2.SymbolStyle.Size = 3

        series1.Label = resMgr.GetString("Current") & "A"
        series2.Label = resMgr.GetString("Previous") & "A"
        Chart2.Reset()

        Chart2.ChartGroups(0).ChartType = 0
        dscoll2 = Chart2.ChartGroups(0).ChartData.SeriesList
        dscoll2.Clear()

        series3 = dscoll2.AddNewSeries
        series3.Label = resMgr.GetString("Current") & "B"
        series4 = dscoll2.AddNewSeries
        series4.Label = resMgr.GetString("Previous") & "B"

        series3.PointData.Length = 500
        series4.PointData.Length = 500

        series3.SymbolStyle.Color = Color.Orange
        series3.LineStyle.Pattern = LinePatternEnum.Solid
        series3.LineStyle.Thickness = 1
        series3.LineStyle.Color = Color.Orange
        series3.SymbolStyle.Shape = SymbolShapeEnum.Box
        series3.SymbolStyle.Size = 3

        series4.SymbolStyle.Color = Color.Crimson
        series4.LineStyle.Pattern = LinePatternEnum.Solid
        series4.LineStyle.Thickness = 1
        series4.LineStyle.Color = Color.Crimson
        series4.SymbolStyle.Shape = SymbolShapeEnum.None
        series4.SymbolStyle.Size = 3

        Chart2.Legend.Compass = CompassEnum.North
        Chart2.Legend.Visible = True
        Chart2.ChartArea.AxisX.AutoMax = False
        Chart2.ChartArea.AxisX.AutoMin = False
        ' The Y axis holds depth, and reversing it draws larger depths lower on the chart.
        Chart2.ChartArea.AxisY.Reversed = True

        Chart1.Legend.Compass = CompassEnum.North
        Chart1.Legend.Visible = True
        Chart1.ChartArea.AxisX.AutoMax = False
        Chart1.ChartArea.AxisX.AutoMin = False
        Chart1.ChartArea.AxisY.Reversed = True
        buildData("A")
        ' Face B is read only when face A found readings. Otherwise the form closes once Load is over.
        If blnDataGood = True Then
            buildData("B")
            ' The bounds add one unit of margin around the plotted differences. For example, a
            ' MinX of -0.5 gives a Min of -1.5, which the next check widens to -2.
            Chart1.ChartArea.AxisX.Max = series1.MaxX + 1
            Chart1.ChartArea.AxisX.Min = series1.MinX - 1
            If Chart1.ChartArea.AxisX.Max < 0 Then
                Chart1.ChartArea.AxisX.Max = 2
            End If
            If Math.Abs(Chart1.ChartArea.AxisX.Min) < 2 Then
                If Chart1.ChartArea.AxisX.Min < 0 Then
                    Chart1.ChartArea.AxisX.Min = -2
                Else
                    Chart1.ChartArea.AxisX.Min = 2
                End If
            End If
            ' This forces Min below zero so that the zero baseline is always on screen. For
            ' example, a MinX of 4 gives a Min of 3, which becomes -2.
            If Chart1.ChartArea.AxisX.Min > 0 Then
                Chart1.ChartArea.AxisX.Min = -2
            End If
            ' Chart2 gets the same bounds, worked out from the face B current series.
            Chart2.ChartArea.AxisX.Max = series3.MaxX + 1
            Chart2.ChartArea.AxisX.Min = series3.MinX - 1
            If Math.Abs(Chart2.ChartArea.AxisX.Max) < 0 Then
                Chart2.ChartArea.AxisX.Max = 2
            End If
            If Chart2.ChartArea.AxisX.Max < 0 Then
                Chart2.ChartArea.AxisX.Max = 2
            End If
            If Math.Abs(Chart2.ChartArea.AxisX.Min) < 2 Then
                If Chart2.ChartArea.AxisX.Min < 0 Then
                    Chart2.ChartArea.AxisX.Min = -2
                Else
                    Chart2.ChartArea.AxisX.Min = 2
                End If
            End If
            If Chart2.ChartArea.AxisX.Min > 0 Then
                Chart2.ChartArea.AxisX.Min = -2
            End If
            With Chart1.ChartArea.AxisX
                .AnnoFormat = FormatEnum.DefaultNumeric
                .GridMajor.Visible = True
            End With
            With Chart1.ChartArea.AxisY
                .AnnoFormat = FormatEnum.DefaultNumeric
                .GridMajor.Visible = True
            End With
            With Chart2.ChartArea.AxisX
                .AnnoFormat = FormatEnum.DefaultNumeric
                .GridMajor.Visible = True
            End With
            With Chart2.ChartArea.AxisY
                .AnnoFormat = FormatEnum.DefaultNumeric
                .GridMajor.Visible = True
            End With
        Else
            ' Closed once Load is over: Mono cannot finish showing a form closed during its Load.
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End If

    End Sub

 
    ''' <summary>
    ''' Walks the readings newest first, one set per RealDate. It fills arThis and the current
    ''' series depths from the set dated rDate, then fills arPrev and the previous series depths
    ''' from the next date. It stops at a third date or at the end of the rows. Face A uses columns
    ''' 5 and 6 and face B uses columns 7 and 8.
    ''' </summary>
    Private Sub buildData(ByVal strFace As String)
        Dim rdrData As SqlCeDataReader
        Dim intCount As Short
        Dim dec0 As Decimal
        Dim dec180 As Decimal
        Dim intRDNo As Short = 1
        Dim intL As Short

        rdrData = getData()
        If Not rdrData Is Nothing Then
            intCount = 0
            ' The rows come sorted by RealDate descending, so the first row always belongs to the
            ' date getData stored in rDate.
            Do While rdrData.Read
                If strFace = "A" Then
                    dec0 = rdrData.Item(5)
                    dec180 = rdrData.Item(6)
                Else
                    dec0 = rdrData.Item(7)
                    dec180 = rdrData.Item(8)
                End If
                If rdrData.GetDateTime(9) = rDate Then
                    If intRDNo = 1 Then
                        ' The value is half the difference of the 0 and 180 readings, divided by
                        ' 100. For example, 250 and -150 give (400 / 2) / 100 = 2.
                        arThis(intCount) = ((dec0 - dec180) / 2) / 100
                        If strFace = "A" Or strEnlarge <> "" Then
                            series1.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                        Else
                            series3.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                        End If
                    Else
                        arPrev(intCount) = ((dec0 - dec180) / 2) / 100
                        If strFace = "A" Or strEnlarge <> "" Then
                            series2.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                        Else
                            series4.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                        End If
                    End If
                    intCount += 1

                Else
                    ' A new date means the current set has ended. The row that triggered the
                    ' change is stored here as the first row of the previous set, so it is not
                    ' lost.
                    intRDNo += 1
                    If intRDNo > 2 Then
                        Exit Do
                    End If
                    ' Cuts arThis to the length of the latest set and empties arPrev, with room for
                    ' a previous set that may be longer. Previous rows are paired with current ones
                    ' by row position, not by ReadingNo.
                    ReDim Preserve arThis(intCount - 1)
                    ReDim arPrev(500)
                    intCount = 0
                    ' rDate now holds the previous date, so the rows that follow match it. getData
                    ' sets rDate again before face B runs.
                    rDate = rdrData.GetDateTime(9)
                    arPrev(intCount) = ((dec0 - dec180) / 2) / 100
                    If strFace = "A" Or strEnlarge <> "" Then
                        series2.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                    Else
                        series4.Y(intCount) = setDepth(rdrData.Item("ReadingNo"))
                    End If
                    intCount += 1
                End If
            Loop
            rdrData.Close()
            If strFace = "A" Then
                ' Only the rows that both sets have are plotted, so each series is cut to them.
                intL = Math.Min(intCount, arThis.Length) - 1
                ' Each X is the newest value minus the previous value at the same row index. For
                ' example, 2 minus 1.5 plots 0.5. If the hole has only one date, arPrev is never
                ' written, so each X is the current value itself. The previous series is drawn at
                ' X = 0 as a baseline.
                For intCount = 0 To intL
                    series1.X(intCount) = (arThis(intCount) - arPrev(intCount))
                    series2.X(intCount) = 0
                Next intCount
                series1.PointData.Length = intL + 1
                series2.PointData.Length = intL + 1
            Else
                intL = Math.Min(intCount, arThis.Length) - 1
                For intCount = 0 To intL
                    series3.X(intCount) = arThis(intCount) - arPrev(intCount)
                    series4.X(intCount) = 0
                Next intCount
                series3.PointData.Length = intL + 1
                series4.PointData.Length = intL + 1
            End If
        End If
   End Sub
    ''' <summary>
    ''' Turns a ReadingNo into a depth using bHoleToShow, so getData must have run first. For
    ''' example, StartDepth 20, EndDepth 0.5 and Interval 0.5 give 40 stations. ReadingNo 1 then
    ''' maps to 20, and ReadingNo 40 maps to 0.5.
    ''' </summary>
    Private Function setDepth(ByVal theRNo As Short) As Decimal
        Dim bh As Borehole
        Dim decStations As Decimal
        Dim theDepth As Decimal
        bh = bHoleToShow
        decStations = (((bh.StartDepth - bh.EndDepth) / bh.Interval)) + 1
        Try
            theDepth = (((decStations - theRNo) * bh.Interval) + bh.EndDepth)
        Catch ex As Exception
            MessageBox.Show("1 - " & ex.Message)
        End Try
        bh = Nothing
        Return theDepth
    End Function
    ''' <summary>
    ''' Returns a reader over the hole's readings, or Nothing after warning the user and clearing
    ''' blnDataGood when the hole has no readings. As a side effect it sets rDate and bHoleToShow.
    ''' </summary>
    Private Function getData()
        Dim rdrData As SqlCeDataReader

        ' Single quotes are doubled so that names containing them stay inside the SQL string
        ' literal.
        strComm = "select max(realdate) from reading where sitecode='" & Replace(strSiteCode, "'", "''") & "' and boreholeno='" & Replace(strHole, "'", "''") & "'"
        rdrData = readData(strComm)
        rdrData.Read()
        ' max() returns NULL when no rows match, and that is how an empty hole is detected.
        If Not IsDBNull(rdrData.Item(0)) Then
            rDate = rdrData.GetDateTime(0)
            rdrData.Close()
            strComm = "select BoreholeNo,StartDepth,EndDepth,Interval,A0Dir,Units,Type,Operator from Borehole where SiteCode = '" & Replace(strSiteCode, "'", "''") & "' and boreholeno='" & Replace(strHole, "'", "''") & "'"
            rdrData = readData(strComm)
            rdrData.Read()
            bHoleToShow = New Borehole(rdrData.GetDecimal(1), rdrData.GetDecimal(2), rdrData.GetDecimal(3), rdrData.Item("A0Dir"), strSiteCode, rdrData.Item("BoreholeNo"), rdrData.Item("Units"), rdrData.Item("Type"), rdrData.Item("Operator"))
            rdrData.Close()
            Return getReadings(strHole)
        Else
            blnDataGood = False
            rdrData.Close()
            myBeep()
            MessageBox.Show("There are no readings for this borehole.")
            Return Nothing
        End If
    End Function
    Friend Function getReadings(ByVal strHole As String) As SqlCeDataReader
        Dim theComm As String

        ' Within each date the rows are sorted by ReadingNo descending, so two sets line up row by
        ' row only when they hold the same ReadingNos.
        theComm = "select ProbeNo,ReadingNo,Temperature,ReadingDate,Operator,A0Reading,A180Reading,B0Reading,B180Reading,RealDate from Reading where SiteCode = '" & Replace(strSiteCode, "'", "''") & "' and BoreholeNo = '" & Replace(strHole, "'", "''") & "' order by RealDate desc,ReadingNo Desc"
        Return readData(theComm)
    End Function


    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub

    Private Sub mnuA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        strEnlarge = "A"
    End Sub

    Private Sub mnuB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        strEnlarge = "B"
    End Sub

    Private Sub mnuNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        strEnlarge = ""
    End Sub

    ''' <summary>
    ''' Opens a separate FormShowOne for a single face. The face letter is also left in strAorB.
    ''' </summary>
    Private Sub mnuA_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuA.Click
        strAorB = "A"
        frmShow1 = New FormShowOne(strAorB)
        frmShow1.Show()
    End Sub

    Private Sub mnuB_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuB.Click
        strAorB = "B"
        frmShow1 = New FormShowOne(strAorB)
        frmShow1.Show()
    End Sub


End Class
