' Stand-in for C1.Win.C1Chart, the commercial chart control that InPort's profile screens
' (FormShow, FormShowOne) draw with. No package serves it, so this is a plain Control with only
' the members those forms call, painting the series it is given with GDI+. PropBag and
' SupportInfo are kept as given and never read.
Namespace C1.Win.C1Chart

    Public Enum Chart2DTypeEnum
        XYPlot = 0
    End Enum

    Public Enum LinePatternEnum
        Solid = 0
    End Enum

    Public Enum SymbolShapeEnum
        None = 0
        Box = 1
    End Enum

    Public Enum CompassEnum
        North = 0
        South = 1
    End Enum

    ' Both formats write the tick values as plain numbers.
    Public Enum FormatEnum
        DefaultNumeric = 0
        GeneralNumber = 1
    End Enum

    Public Class C1Chart
        Inherits Control

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
            Reset()
        End Sub

        ' Kept as given; the stand-in never reads them.
        Public Property PropBag As String
        Public Property SupportInfo As String

        ' Reset gives each a new value through its backing field.
        Public ReadOnly Property ChartGroups As ChartGroupsCollection
        Public ReadOnly Property Legend As Legend
        Public ReadOnly Property ChartArea As ChartArea

        ' Back to an empty chart: no series, hidden legend, automatic axes.
        Public Sub Reset()
            _ChartGroups = New ChartGroupsCollection(Me)
            _Legend = New Legend()
            _ChartArea = New ChartArea()
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim all As New List(Of ChartDataSeries)
            For Each grp As ChartGroup In ChartGroups.Groups
                all.AddRange(grp.ChartData.SeriesList.Items)
            Next
            Dim fh As Integer = Font.Height

            ' Legend: one entry per series (line sample, symbol, label), wrapped into rows.
            Dim entries As New List(Of Rectangle)
            Dim legendHeight As Integer = 0
            If Legend.Visible AndAlso all.Count > 0 Then
                Dim lx As Integer = 4, row As Integer = 0
                For Each s As ChartDataSeries In all
                    Dim w As Integer = 22 + CInt(g.MeasureString(If(s.Label, ""), Font).Width)
                    If lx > 4 AndAlso lx + w > Width - 4 Then
                        lx = 4
                        row += 1
                    End If
                    entries.Add(New Rectangle(lx, row * fh, w, fh))
                    lx += w + 6
                Next
                legendHeight = (row + 1) * fh + 6
            End If
            Dim legendTop As Integer = If(Legend.Compass = CompassEnum.South, Height - legendHeight + 3, 3)

            ' Axis ranges and ticks.
            Dim xr As Double() = ChartArea.AxisX.Range(all, True)
            Dim yr As Double() = ChartArea.AxisY.Range(all, False)
            Dim xTicks As List(Of Double) = Ticks(xr(0), xr(1))
            Dim yTicks As List(Of Double) = Ticks(yr(0), yr(1))
            Dim yLabelWidth As Integer = 0
            For Each v As Double In yTicks
                yLabelWidth = Math.Max(yLabelWidth, CInt(g.MeasureString(Anno(v), Font).Width))
            Next
            Dim top As Integer = If(Legend.Compass = CompassEnum.North, legendHeight, 0) + fh \ 2 + 2
            Dim bottom As Integer = If(Legend.Compass = CompassEnum.South, legendHeight, 0) + fh + 4
            Dim plot As New Rectangle(yLabelWidth + 6, top, Width - yLabelWidth - 6 - 10, Height - top - bottom)
            If plot.Width < 4 OrElse plot.Height < 4 Then Return

            Dim mapX As Func(Of Double, Single) = Function(v) CSng(plot.Left + Frac(v, xr, ChartArea.AxisX.Reversed) * plot.Width)
            Dim mapY As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - Frac(v, yr, ChartArea.AxisY.Reversed) * plot.Height)

            g.FillRectangle(Brushes.White, plot)
            Using gridPen As New Pen(Color.LightGray), textBrush As New SolidBrush(ForeColor)
                For Each v As Double In xTicks
                    Dim px As Single = mapX(v)
                    If ChartArea.AxisX.GridMajor.Visible Then g.DrawLine(gridPen, px, plot.Top, px, plot.Bottom)
                    g.DrawLine(Pens.Black, px, plot.Bottom, px, plot.Bottom + 3)
                    Dim t As String = Anno(v)
                    Dim tw As Single = g.MeasureString(t, Font).Width
                    g.DrawString(t, Font, textBrush, Math.Min(Math.Max(px - tw / 2, 0), Width - tw), plot.Bottom + 3)
                Next
                For Each v As Double In yTicks
                    Dim py As Single = mapY(v)
                    If ChartArea.AxisY.GridMajor.Visible Then g.DrawLine(gridPen, plot.Left, py, plot.Right, py)
                    g.DrawLine(Pens.Black, plot.Left - 3, py, plot.Left, py)
                    Dim t As String = Anno(v)
                    g.DrawString(t, Font, textBrush, plot.Left - 3 - g.MeasureString(t, Font).Width, py - fh / 2.0F)
                Next
                g.DrawRectangle(Pens.Black, plot)

                ' Series: the set points, in index order, as lines and symbols.
                Dim oldClip As Region = g.Clip
                g.SetClip(plot)
                For Each s As ChartDataSeries In all
                    Dim pts As New List(Of PointF)
                    For i As Integer = 0 To s.PointData.Length - 1
                        If s.PointData.IsSet(i) Then pts.Add(New PointF(mapX(s.PointData.Xs(i)), mapY(s.PointData.Ys(i))))
                    Next
                    Using p As Pen = s.LineStyle.MakePen()
                        If pts.Count > 1 Then g.DrawLines(p, pts.ToArray())
                    End Using
                    For Each pt As PointF In pts
                        s.SymbolStyle.Draw(g, pt)
                    Next
                Next
                g.Clip = oldClip

                ' Legend entries.
                For i As Integer = 0 To entries.Count - 1
                    Dim s As ChartDataSeries = all(i)
                    Dim r As Rectangle = entries(i)
                    Dim midY As Single = legendTop + r.Top + fh / 2.0F
                    Using p As Pen = s.LineStyle.MakePen()
                        g.DrawLine(p, r.Left, midY, r.Left + 16, midY)
                    End Using
                    s.SymbolStyle.Draw(g, New PointF(r.Left + 8, midY))
                    g.DrawString(If(s.Label, ""), Font, textBrush, r.Left + 20, legendTop + r.Top)
                Next
            End Using
        End Sub

        ' Where v lies between the range's ends, 0 to 1 (1 to 0 when reversed).
        Private Shared Function Frac(ByVal v As Double, ByVal r As Double(), ByVal reversed As Boolean) As Double
            Dim f As Double = (v - r(0)) / (r(1) - r(0))
            Return If(reversed, 1 - f, f)
        End Function

        ' Evenly spaced round values from min to max, about five of them.
        Private Shared Function Ticks(ByVal min As Double, ByVal max As Double) As List(Of Double)
            Dim result As New List(Of Double)
            Dim stp As Double = NiceStep(max - min)
            Dim v As Double = Math.Ceiling(min / stp - 0.000001) * stp
            While v <= max + stp * 0.000001
                result.Add(Math.Round(v, 10))
                v += stp
            End While
            Return result
        End Function

        Friend Shared Function NiceStep(ByVal span As Double) As Double
            Dim raw As Double = span / 5
            Dim mag As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            Dim n As Double = raw / mag
            Return If(n < 1.5, 1, If(n < 3.5, 2, If(n < 7.5, 5, 10))) * mag
        End Function

        Private Shared Function Anno(ByVal v As Double) As String
            Return v.ToString("0.###", Globalization.CultureInfo.CurrentCulture)
        End Function
    End Class

    Public Class ChartGroupsCollection
        Friend ReadOnly Groups As New List(Of ChartGroup)

        Friend Sub New(ByVal owner As C1Chart)
            Groups.Add(New ChartGroup(owner))
            Groups.Add(New ChartGroup(owner))
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ChartGroup
            Get
                Return Groups(index)
            End Get
        End Property
    End Class

    Public Class ChartGroup
        Friend Sub New(ByVal owner As C1Chart)
            ChartData = New ChartData(owner)
        End Sub

        ''' <summary>
        ''' ChartType is stored but never read: OnPaint draws every group's series as lines and
        ''' symbols, whereas C1Chart draws a group according to its chart type.
        ''' </summary>
        Public Property ChartType As Chart2DTypeEnum = Chart2DTypeEnum.XYPlot
        Public ReadOnly Property ChartData As ChartData
    End Class

    Public Class ChartData
        Friend Sub New(ByVal owner As C1Chart)
            SeriesList = New ChartDataSeriesCollection(owner)
        End Sub

        Public ReadOnly Property SeriesList As ChartDataSeriesCollection
    End Class

    ' Adding, clearing and setting points repaint the chart; styles, legend and axes are taken
    ' at the next paint (the forms set them all before the chart first shows).
    Public Class ChartDataSeriesCollection
        Private ReadOnly owner As C1Chart
        Friend ReadOnly Items As New List(Of ChartDataSeries)

        Friend Sub New(ByVal owner As C1Chart)
            Me.owner = owner
        End Sub

        Public Sub Clear()
            Items.Clear()
            owner.Invalidate()
        End Sub

        Public Function AddNewSeries() As ChartDataSeries
            Dim s As New ChartDataSeries(owner)
            Items.Add(s)
            owner.Invalidate()
            Return s
        End Function
    End Class

    Public Class ChartDataSeries
        Private ReadOnly owner As C1Chart

        Friend Sub New(ByVal owner As C1Chart)
            Me.owner = owner
        End Sub

        Public ReadOnly Property PointData As New PointData()
        Public ReadOnly Property LineStyle As New ChartLineStyle()
        Public ReadOnly Property SymbolStyle As New ChartSymbolStyle()
        Public Property Label As String = ""

        ' Assigning X or Y makes point i a set point; the other value stays 0 until assigned.
        Public Property X(ByVal i As Integer) As Double
            Get
                Return If(i < PointData.Length, PointData.Xs(i), 0)
            End Get
            Set(ByVal value As Double)
                PointData.Mark(i)
                PointData.Xs(i) = value
                owner.Invalidate()
            End Set
        End Property

        Public Property Y(ByVal i As Integer) As Double
            Get
                Return If(i < PointData.Length, PointData.Ys(i), 0)
            End Get
            Set(ByVal value As Double)
                PointData.Mark(i)
                PointData.Ys(i) = value
                owner.Invalidate()
            End Set
        End Property

        ' Smallest and largest X of the set points; 0 when none is set.
        Public ReadOnly Property MinX As Double
            Get
                Dim v As List(Of Double) = PointData.SetValues(True)
                Return If(v.Count = 0, 0, v.Min())
            End Get
        End Property

        Public ReadOnly Property MaxX As Double
            Get
                Dim v As List(Of Double) = PointData.SetValues(True)
                Return If(v.Count = 0, 0, v.Max())
            End Get
        End Property
    End Class

    Public Class PointData
        Friend Xs(-1) As Double
        Friend Ys(-1) As Double
        Friend IsSet(-1) As Boolean

        Public Property Length As Integer
            Get
                Return Xs.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve Xs(value - 1)
                ReDim Preserve Ys(value - 1)
                ReDim Preserve IsSet(value - 1)
            End Set
        End Property

        ' An index past the end lengthens the series.
        Friend Sub Mark(ByVal i As Integer)
            If i >= Length Then Length = i + 1
            IsSet(i) = True
        End Sub

        Friend Function SetValues(ByVal ofX As Boolean) As List(Of Double)
            Dim result As New List(Of Double)
            For i As Integer = 0 To Length - 1
                If IsSet(i) Then result.Add(If(ofX, Xs(i), Ys(i)))
            Next
            Return result
        End Function
    End Class

    Public Class ChartLineStyle
        Public Property Color As Color = Color.Black
        Public Property Pattern As LinePatternEnum = LinePatternEnum.Solid
        Public Property Thickness As Integer = 1

        ''' <summary>
        ''' The pen is built from Color and Thickness alone, and Pattern is never read, whereas
        ''' C1Chart draws a series line in the pattern its LineStyle names.
        ''' </summary>
        Friend Function MakePen() As Pen
            Return New Pen(Color, Math.Max(Thickness, 1))
        End Function
    End Class

    Public Class ChartSymbolStyle
        Public Property Color As Color = Color.Black
        Public Property Shape As SymbolShapeEnum = SymbolShapeEnum.None
        Public Property Size As Integer = 5

        Friend Sub Draw(ByVal g As Graphics, ByVal at As PointF)
            If Shape = SymbolShapeEnum.None Then Return
            Using b As New SolidBrush(Color)
                g.FillRectangle(b, at.X - Size / 2.0F, at.Y - Size / 2.0F, Size, Size)
            End Using
        End Sub
    End Class

    Public Class Legend
        Public Property Visible As Boolean = False
        Public Property Compass As CompassEnum = CompassEnum.North
    End Class

    Public Class ChartArea
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
    End Class

    Public Class Axis
        Private minValue, maxValue As Double
        Private minSet, maxSet As Boolean

        Public Property AutoMin As Boolean = True
        Public Property AutoMax As Boolean = True
        Public Property Reversed As Boolean = False
        Public Property AnnoFormat As FormatEnum = FormatEnum.DefaultNumeric
        Public ReadOnly Property GridMajor As New ChartGridStyle()

        Public Property Min As Double
            Get
                Return minValue
            End Get
            Set(ByVal value As Double)
                minValue = value
                minSet = True
            End Set
        End Property

        Public Property Max As Double
            Get
                Return maxValue
            End Get
            Set(ByVal value As Double)
                maxValue = value
                maxSet = True
            End Set
        End Property

        ' The ends drawn: Min and Max where Auto is off and they were set, else the data's
        ' extremes widened to round values.
        Friend Function Range(ByVal all As List(Of ChartDataSeries), ByVal ofX As Boolean) As Double()
            Dim values As New List(Of Double)
            For Each s As ChartDataSeries In all
                values.AddRange(s.PointData.SetValues(ofX))
            Next
            Dim lo As Double = If(values.Count = 0, 0, values.Min())
            Dim hi As Double = If(values.Count = 0, 1, values.Max())
            If lo = hi Then lo -= 1 : hi += 1
            Dim stp As Double = C1Chart.NiceStep(hi - lo)
            lo = If(Not AutoMin AndAlso minSet, minValue, Math.Floor(lo / stp) * stp)
            hi = If(Not AutoMax AndAlso maxSet, maxValue, Math.Ceiling(hi / stp) * stp)
            If lo > hi Then
                Dim t As Double = lo : lo = hi : hi = t
            End If
            If lo = hi Then hi = lo + 1
            Return New Double() {lo, hi}
        End Function
    End Class

    Public Class ChartGridStyle
        Public Property Visible As Boolean = False
    End Class

End Namespace
