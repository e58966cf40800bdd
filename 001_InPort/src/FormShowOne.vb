' Plots the newest and the previous set of inclinometer readings for one face (A or B) of the
' borehole named in bHoleToShow. On load the form builds a chart and calls showchart, which styles
' two series and calls buildData. buildData gets its rows from getData, which first stores the
' newest reading date in rDate and the borehole geometry in bhole, then returns every reading
' newest first. Each row's depth comes from setDepth, which needs bhole, so getData must finish
' before any depth is computed.
Imports C1.Win.C1Chart
Imports System.Data.SqlServerCe

Public Class FormShowOne
    ''' <summary>
    ''' Holds "A" or "B" only when the constructor set it; any other value leaves it Nothing, which
    ''' showchart colours and buildData reads like face B.
    ''' </summary>
    Private strFace As String
    Private strHole As String
    Private series1 As ChartDataSeries
    Private series2 As ChartDataSeries
    Private dscoll As ChartDataSeriesCollection
    Private strComm As String
    Private strDate As String
    ''' <summary>
    ''' Set by getData to the newest RealDate; buildData then moves it to the previous date when the
    ''' row dates change.
    ''' </summary>
    Private rDate As DateTime
    ''' <summary>
    ''' Built by getData before any reading is read; setDepth depends on its StartDepth, EndDepth
    ''' and Interval.
    ''' </summary>
    Private bhole As Borehole
    ''' <summary>
    ''' Indexes 0 to 500, so each set can hold up to 501 readings.
    ''' </summary>
    Private arThis(500) As Decimal
    Private arPrev(500) As Decimal
    Private Sub SetFace(ByVal face As String)
        If face = "A" Or face = "B" Then
            strFace = face
        End If
    End Sub

    Public Sub New(ByVal face As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetFace(face)
    End Sub
    ''' <summary>
    ''' Creates the chart control, adds it to the form, takes the hole number from bHoleToShow and
    ''' draws the chart.
    ''' </summary>
    Private Sub FormShowOne_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Chart1 = New C1Chart()
        Chart1.BackColor = System.Drawing.Color.FromArgb(173, 216, 230)
        Chart1.Location = New System.Drawing.Point(16, 24)
        Chart1.PropBag = "<?xml version=""1.0""?><Chart2DPropBag Version=""""><StyleCollection>" & _
            "<NamedStyle Name=""PlotArea"" ParentName=""Area"" StyleData=""Border=1,-16777216,1;"" />" & _
            "<NamedStyle Name=""Legend"" ParentName=""Legend.default"" />" & _
            "<NamedStyle Name=""Footer"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;"" />" & _
            "<NamedStyle Name=""Area"" ParentName=""Area.default"" />" & _
            "<NamedStyle Name=""Control"" ParentName=""Control.default"" StyleData=""BackColor=-5383962;"" />" & _
            "<NamedStyle Name=""AxisX"" ParentName=""Area"" StyleData=""Rotation=0;Border=1,-16777216,1;AlignHorz=2;BackColor=16777215;Opaque=False;AlignVert=2;"" />" & _
            "<NamedStyle Name=""AxisY"" ParentName=""Area"" StyleData=""Rotation=3;Border=1,-16777216,1;AlignHorz=1;BackColor=16777215;Opaque=False;AlignVert=1;"" />" & _
            "<NamedStyle Name=""LabelStyleDefault"" ParentName=""LabelStyleDefault.default"" />" & _
            "<NamedStyle Name=""Legend.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;Wrap=False;AlignVert=0;"" />" & _
            "<NamedStyle Name=""LabelStyleDefault.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;BackColor=16777215;"" />" & _
            "<NamedStyle Name=""Header"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;"" />" & _
            "<NamedStyle Name=""Control.default"" StyleData=""Border=1,-16777216,1;"" />" & _
            "<NamedStyle Name=""AxisY2"" ParentName=""Area"" StyleData=""Rotation=1;Border=1,-16777216,1;AlignHorz=3;BackColor=16777215;AlignVert=1;"" />" & _
            "<NamedStyle Name=""Area.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;AlignVert=0;"" />" & _
            "</StyleCollection><ChartGroupsCollection><ChartGroup>" & _
            "<DataSerializer Hole=""3.4028234663852886E+38"" DefaultSet=""True""><DataSeriesCollection>" & _
            "<DataSeriesSerializer SeriesLabel=""series 0""><LineStyle Color=""-4684277"" /><SymbolStyle Color=""-32944"" Shape=""1"" /><X>1;2;3;4;5</X><Y>20;22;19;24;25</Y><Y1 /><Y2 /><Y3 /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer>" & _
            "<DataSeriesSerializer SeriesLabel=""series 1""><LineStyle Color=""-5658199"" /><SymbolStyle Color=""-10185235"" Shape=""2"" /><X>1;2;3;4;5</X><Y>8;12;10;12;15</Y><Y1 /><Y2 /><Y3 /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer>" & _
            "<DataSeriesSerializer SeriesLabel=""series 2""><LineStyle Color=""-16751616"" /><SymbolStyle Color=""-1828"" Shape=""3"" /><X>1;2;3;4;5</X><Y>10;16;17;15;23</Y><Y1 /><Y2 /><Y3 /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer>" & _
            "<DataSeriesSerializer SeriesLabel=""series 3""><LineStyle Color=""-4343957"" /><SymbolStyle Color=""-2354116"" Shape=""4"" /><X>1;2;3;4;5</X><Y>16;19;15;22;18</Y><Y1 /><Y2 /><Y3 /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer>" & _
            "</DataSeriesCollection></DataSerializer><Name>Group1</Name><ChartType>0</ChartType><Pie /><Bar /><HiLoData /><Bubble /><Polar /><Radar /></ChartGroup>" & _
            "<ChartGroup><DataSerializer Hole=""3.4028234663852886E+38"" /><Name>Group2</Name><ChartType>0</ChartType><Pie /><Bar /><HiLoData /><Bubble /><Polar /><Radar /></ChartGroup>" & _
            "</ChartGroupsCollection><Header Compass=""0""><Text /></Header><Footer Compass=""1""><Text /></Footer><Legend Compass=""2"" Text="""" Visible=""False"" Orientation=""0"" /><ChartArea /><Axes><Axis /><Axis /><Axis /></Axes><Data /></Chart2DPropBag>"
        Chart1.Size = New System.Drawing.Size(184, 232)
        Chart1.Text = "C1Chart1"
        Me.Controls.Add(Chart1)
        Me.strHole = bHoleToShow.BoreholeNo
        showchart()
    End Sub

    ''' <summary>
    ''' Rebuilds the chart from scratch on each call, so it can be called again to redraw.
    ''' </summary>
    Private Sub showchart()
        Chart1.Reset()
        Chart1.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
        Me.dscoll = Chart1.ChartGroups(0).ChartData.SeriesList
        Me.dscoll.Clear()
        Me.series1 = dscoll.AddNewSeries()
        Me.series2 = dscoll.AddNewSeries()
        'set the size of each series - this must be done before filling data    
        series1.PointData.Length = 500                  ' dont think required for x,y series 
        series2.PointData.Length = 500                  ' dont think required for x,y series
        'set the default linestyles
        If strFace = "A" Then                           ' pexp color dark blue
            series1.SymbolStyle.Color = Color.DarkBlue
            series1.LineStyle.Color = Color.DarkBlue
        Else                                            ' post color Orange
            series1.SymbolStyle.Color = Color.Orange
            series1.LineStyle.Color = Color.Orange
        End If
        series1.LineStyle.Pattern = LinePatternEnum.Solid
        series1.LineStyle.Thickness = 1
        'set the default symbol style
        series1.SymbolStyle.Shape = SymbolShapeEnum.Box
        series1.SymbolStyle.Size = 3
        series2.SymbolStyle.Color = Color.Crimson
        series2.LineStyle.Pattern = LinePatternEnum.Solid
        series2.LineStyle.Thickness = 1
        series2.LineStyle.Color = Color.Crimson
        'set the default symbol style
        series2.SymbolStyle.Shape = SymbolShapeEnum.None
        series2.SymbolStyle.Size = 3

        series1.Label = "Current " & strFace
        series2.Label = "Prev " & strFace
        Chart1.Legend.Compass = CompassEnum.South
        Chart1.Legend.Visible = True

        Chart1.ChartArea.AxisX.AutoMax = False
        Chart1.ChartArea.AxisX.AutoMin = False
        ' The Y axis is reversed, so greater depths plot lower on the chart.
        Chart1.ChartArea.AxisY.Reversed = True
        buildData(strFace)

        ' The X range pads the data by 0.2 on each side and is widened to take in 0. For example,
        ' MinX 0.4 and MaxX 1.3 give Min 0.2 and Max 1.5, and Min is then set to 0.
        Chart1.ChartArea.AxisX.Max = series1.MaxX + 0.2
        Chart1.ChartArea.AxisX.Min = series1.MinX - 0.2
        If Chart1.ChartArea.AxisX.Max < 0 Then Chart1.ChartArea.AxisX.Max = 0
        If Chart1.ChartArea.AxisX.Min > 0 Then Chart1.ChartArea.AxisX.Min = 0
        With Chart1.ChartArea.AxisX
            .AnnoFormat = FormatEnum.GeneralNumber
            .GridMajor.Visible = True
        End With

        With Chart1.ChartArea.AxisY
            .AnnoFormat = FormatEnum.GeneralNumber
            .GridMajor.Visible = True
        End With

    End Sub
    ''' <summary>
    ''' Reads rows newest date first and fills arThis from the newest date and arPrev from the date
    ''' before it. Each series gets its own depths on Y, and the X values are filled only after the
    ''' loop. Reading stops at the third distinct date.
    ''' </summary>
    Private Sub buildData(ByVal strFace As String)
        Dim I As Short                     ' array members
        Dim theJ As Short                   ' iterates thru SQL
        Dim totGroups As Short
        Dim dec0 As Decimal
        Dim dec180 As Decimal
        Dim j As Short = 1                  ' looking for first and second dates


        ' Nothing comes back when the hole has no readings, and the chart keeps its empty series.
        Dim reader As SqlCeDataReader = getData()
        If reader Is Nothing Then Exit Sub
        I = 0

        While reader.Read
            ' Columns 5 to 8 are A0, A180, B0 and B180, in the order getReadings selects them.
            If strFace = "A" Then
                dec0 = CType(reader(5), Decimal) 'A0Reading
                dec180 = CType(reader(6), Decimal) 'A180Reading
            Else
                dec0 = CType(reader(7), Decimal) 'B0Reading
                dec180 = CType(reader(8), Decimal)  'B180Reading
            End If
            ' Rows for one date follow each other because of the ORDER BY in getReadings, so a
            ' change of date marks the start of the next set.
            If reader.GetDateTime(9) = rDate Then
                If j = 1 Then
                    ' Half the difference of the 0 and 180 readings, scaled by 1/100. For example,
                    ' 150 and -130 give (280 / 2) / 100 = 1.4.
                    arThis(I) = ((dec0 - dec180) / 2) / 100  ' calc difference
                    series1.Y(I) = setDepth(reader.Item("ReadingNo")) 'yaxis is depth
                Else
                    arPrev(I) = ((dec0 - dec180) / 2) / 100  ' calc difference
                    series2.Y(I) = setDepth(reader.Item("ReadingNo")) 'yaxis is depth
                End If
                I += 1
            Else
                ' The first row of a new date is handled here and is not skipped, so it is stored
                ' as element 0 of arPrev.
                j += 1
                If j > 2 Then
                    Exit While
                Else
                    ' arThis keeps the current set's length; arPrev is emptied, with room for a
                    ' previous set that may be longer.
                    ReDim Preserve arThis(I - 1)
                    ReDim arPrev(500)
                    I = 0                                               ' reset array ptr
                    rDate = reader.GetDateTime(9)
                    arPrev(I) = ((dec0 - dec180) / 2) / 100  ' calc difference
                    series2.Y(I) = setDepth(reader.Item("ReadingNo")) 'yaxis is depth
                    I += 1                                              '   advance array ptr           
                End If
            End If
        End While
        reader.Close()
        ' Only the rows that both sets have are plotted, so both series are cut to them.
        totGroups = Math.Min(I, arThis.Length) - 1
        For theJ = 0 To totGroups
            ' Each point is the change from the previous set at the same position. Because both
            ' sets are ordered by ReadingNo descending, matching positions usually match readings.
            ' With only one date, arPrev stays zero and the current values are plotted unchanged.
            series1.X(theJ) = arThis(theJ) - arPrev(theJ)                ' xaxis is diff between readings
            ' The previous series is drawn as a zero line at its own depths.
            series2.X(theJ) = 0
        Next
        ' Cutting the lengths drops the unfilled points that were left from the 500 set in
        ' showchart.
        series1.PointData.Length = totGroups + 1
        series2.PointData.Length = totGroups + 1
    End Sub
    ''' <summary>
    ''' Turns a reading number into a depth using bhole. If the depth calculation throws, a message
    ''' is shown and 0 is returned.
    ''' </summary>
    Private Function setDepth(ByVal theRNo As Short) As Decimal
        Dim decStations As Decimal
        Dim theDepth As Decimal
        With Me.bhole
            decStations = ((.StartDepth - .EndDepth) / .Interval) + 1
            Try
                ' Reading 1 sits at StartDepth and reading decStations sits at EndDepth. For
                ' example, with StartDepth 20, EndDepth 0.5 and Interval 0.5, decStations is 40,
                ' reading 1 gives 20 and reading 40 gives 0.5.
                theDepth = ((decStations - theRNo) * (.Interval)) + .EndDepth
            Catch ex As Exception
                MessageBox.Show("1 - " & ex.Message)
            End Try
        End With
        Return theDepth
    End Function
    ''' <summary>
    ''' Runs three queries in order: the newest date, the borehole row and then all readings. Single
    ''' quotes in the site code and hole number are doubled before they go into each query.
    ''' </summary>
    Private Function getData()
        Dim results As SqlCeDataReader
        Me.strComm = "select max(realdate) from reading where sitecode='" & _
         Replace(strSiteCode, "'", "''") & "' and boreholeno='" & Replace(Me.strHole, "'", "''") & "'"
        results = readData(Me.strComm)
        ' max() always returns one row, so this Read is not checked.
        results.Read()
        ' With no reading for the hole, max() returns NULL: there is nothing to show.
        If results.IsDBNull(0) Then
            results.Close()
            myBeep()
            MessageBox.Show("There are no readings for this borehole.")
            Return Nothing
        End If
        ' Must be set here, because buildData compares each row's RealDate to this value to find
        ' the end of the newest set.
        Me.rDate = results.GetDateTime(0)
        results.Close()

        Me.strComm = "select BoreholeNo,StartDepth,EndDepth,Interval,A0Dir,Units,Type,Operator" & _
        " from Borehole where SiteCode = '" & Replace(strSiteCode, "'", "''") & "'" & " and boreholeno='" & Replace(Me.strHole, "'", "''") & "'"
        results = readData(Me.strComm)
        ' The first matching borehole row is used. Columns 1 to 3 are StartDepth, EndDepth and
        ' Interval, which become the first three constructor arguments.
        results.Read()
        bhole = New Borehole(results.GetDecimal(1), results.GetDecimal(2), _
                        results.GetDecimal(3), CType(results.Item("A0Dir"), String), _
                        strSiteCode, CType(results.Item("BoreholeNo"), String), _
                        CType(results.Item("Units"), Char), CType(results.Item("Type"), String), _
                        CType(results.Item("Operator"), String))
        results.Close()
        ' The reader is left open for buildData, which closes it.
        Return getReadings(Me.strHole)
    End Function
    'Return a data reader for strhole - for all readdates 
    '
    Friend Function getReadings(ByVal strHole As String) As SqlCeDataReader
        Dim command As String
        ' RealDate descending puts the newest set first, and ReadingNo descending orders the rows
        ' within each set. buildData depends on both orderings.
        command = "select ProbeNo,ReadingNo,Temperature,ReadingDate,Operator,A0Reading,A180Reading,B0Reading,B180Reading,RealDate " & _
        "from Reading where SiteCode = '" & Replace(strSiteCode, "'", "''") & "' and BoreholeNo = '" & _
        Replace(strHole, "'", "''") & "' order by RealDate desc,ReadingNo Desc"
        Return readData(command)
    End Function
    ''' <summary>
    ''' Both menu items close the form.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub
    Private Sub mnuCloseOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseOne.Click
        Me.Close()
    End Sub
End Class
