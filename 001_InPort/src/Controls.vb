Imports System.Data.SqlServerCe

''' <summary>
''' Binds a reader's rows to a combo box as ComboEntry items: the first column is the code, the
''' second the text.
''' </summary>
Module Controls

    Public Class ComboEntry
        Private strCode, strDesc As String

        Public Sub New(ByVal code As String, ByVal desc As String)
            strCode = code
            strDesc = desc
        End Sub

        Public ReadOnly Property elCode() As String
            Get
                Return strCode
            End Get
        End Property

        Public ReadOnly Property elDesc() As String
            Get
                Return strDesc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Returns False, and leaves the combo as it was, when the reader has no rows.
    ''' </summary>
    Friend Function build_combo(ByVal dr As SqlCeDataReader, ByRef cmbBox As ComboBox) As Boolean
        Dim alEntries As ArrayList = readEntries(dr, New ArrayList)
        If alEntries.Count = 0 Then Return False
        bindCombo(cmbBox, alEntries)
        Return True
    End Function

    ''' <summary>
    ''' An empty entry comes first, which the forms take as no selection.
    ''' </summary>
    Friend Sub build_borehole_combo(ByVal dr As SqlCeDataReader, ByRef cmbCombo As ComboBox)
        Dim alEntries As New ArrayList
        alEntries.Add(New ComboEntry("", ""))
        bindCombo(cmbCombo, readEntries(dr, alEntries))
    End Sub

    Private Function readEntries(ByVal dr As SqlCeDataReader, ByVal alEntries As ArrayList) As ArrayList
        Do While dr.Read
            alEntries.Add(New ComboEntry(CStr(dr(0)), CStr(dr(1))))
        Loop
        dr.Close()
        Return alEntries
    End Function

    ' The members are set before the data source, so no SelectedIndexChanged handler sees a
    ' half-bound combo.
    Private Sub bindCombo(ByVal cmbBox As ComboBox, ByVal alEntries As ArrayList)
        cmbBox.ValueMember = "elCode"
        cmbBox.DisplayMember = "elDesc"
        cmbBox.DataSource = alEntries
    End Sub

End Module
