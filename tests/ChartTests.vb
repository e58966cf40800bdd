Imports System.Reflection
Imports C1.Win.C1Chart
Imports In_Port
Imports In_Port.MiscRoutines
Imports In_Port.DataRoutines

' The profile charts: the change per depth between the two latest runs, for faces A and B.
Public Class ChartTests
    Implements IDisposable

    Public Sub New()
        FreshDatabase()
        strSiteCode = "C1"
        strOperator = "Cy"
        SaveHole("B1", "3", "1", "1.0", "N", "M"c, "V", "N"c)
        SaveHole("B2", "3", "1", "1.0", "N", "M"c, "V", "N"c)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closeForms()
    End Sub

    Private Shared Function Series(ByVal frm As System.Windows.Forms.Form, ByVal name As String) As ChartDataSeries
        Return CType(frm.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), ChartDataSeries)
    End Function

    ' The series' points as X, Y pairs; it must hold just these.
    Private Shared Function Points(ByVal s As ChartDataSeries, Optional ByVal n As Integer = 3) As Double()
        Assert.Equal(n, s.PointData.Length)
        Return Enumerable.Range(0, n).SelectMany(Function(i) {Math.Round(s.X(i), 4), s.Y(i)}).ToArray()
    End Function

    Private Shared Sub Run(ByVal day As Integer, ByVal readings As Short, ByVal a0 As Func(Of Short, Short))
        Dim r As Reading
        r.Borehole = "B1"
        dtReadingsDate = New Date(2026, 1, day, 9, 0, 0)
        r.RDate = dateToString(dtReadingsDate)
        r.A180Reading = -100
        For n As Short = 1 To readings
            r.SeqNo = n
            r.A0Reading = a0(n)
            saveReading(r, 180)
        Next
    End Sub

    <Fact>
    Public Sub ProfileShowsTheChangeBetweenTheTwoLatestRuns()
        ' Each run: A is (A0 - A180) / 2 / 100 per depth. The previous run is 1.5 (A) and 0.5 (B)
        ' everywhere; the current one 2.0, 2.5, 3.0 (A) and 0.55, 0.6, 0.65 (B) for readings 1-3.
        Dim r As Reading
        r.Borehole = "B1"
        For Each run As Date In {New Date(2026, 1, 5, 9, 0, 0), New Date(2026, 1, 12, 9, 0, 0), New Date(2025, 12, 1, 9, 0, 0)}
            dtReadingsDate = run
            r.RDate = dateToString(run)
            For n As Short = 1 To 3
                r.SeqNo = n
                Dim current As Boolean = run.Day = 12
                r.A0Reading = If(current, 200 + 100 * n, 200) : r.A180Reading = -100
                r.B0Reading = If(current, 50 + 10 * n, 50) : r.B180Reading = -50
                If run.Year = 2025 Then r.A0Reading = 9999
                saveReading(r, 180)
            Next
        Next
        strHoleToShow = "B1"
        Dim frm As New FormShow
        frm.Show()
        ' Rows come deepest reading first: reading 3 at depth 1, then 2 at 2, then 1 at 3.
        Assert.Equal({1.5, 1, 1.0, 2, 0.5, 3}, Points(Series(frm, "series1")))
        Assert.Equal({0.0, 1, 0.0, 2, 0.0, 3}, Points(Series(frm, "series2")))
        Assert.Equal({0.15, 1, 0.1, 2, 0.05, 3}, Points(Series(frm, "series3")))
        frm.mnuB.PerformClick()
        Assert.Equal({0.15, 1, 0.1, 2, 0.05, 3}, Points(Series(frmShow1, "series1")))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub APartialLatestRunIsPairedWithTheRowsOfTheRunBefore()
        ' The previous run is 1.5 at readings 1-3; the latest, cut short, 2.0 and 2.5 at 1-2.
        Run(5, 3, Function(n) 200)
        Run(12, 2, Function(n) 200 + 100 * n)
        strHoleToShow = "B1"
        Dim frm As New FormShow
        frm.Show()
        Assert.Equal({1.0, 2, 0.5, 3}, Points(Series(frm, "series1"), 2))
        frm.mnuA.PerformClick()
        Assert.Equal({1.0, 2, 0.5, 3}, Points(Series(frmShow1, "series1"), 2))
        ' With the readings gone since, the single face says so.
        commExec("delete from Reading")
        frm.mnuB.PerformClick()
        Assert.Equal({"There are no readings for this borehole."}, Messages)
    End Sub

    <Fact>
    Public Sub ProfileOfAHoleWithNoReadingsSaysSoAndCloses()
        strHoleToShow = "B2"
        Dim frm As New FormShow
        frm.Show()
        Settle()
        Assert.Equal({"There are no readings for this borehole."}, Messages)
        Assert.True(frm.IsDisposed)
    End Sub
End Class
