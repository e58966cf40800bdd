' Stand-in for System.Data.SqlServerCe (SQL Server Compact), which has no build for Linux. Only
' the members InPort calls, handing on to SQLite through Mono.Data.Sqlite. SqlCeCommand.Translate
' takes each statement as SQL Server Compact takes it.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Friend Inner As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(GetDateFunction))
            SqliteFunction.RegisterFunction(GetType(DateDiffFunction))
        End Sub

        ''' <summary>
        ''' "Data Source = Storage Card\DB_Inport2.sdf": the path as the code gives it, taken
        ''' relative to the working directory.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
            Dim path As String = connectionString.Substring(connectionString.IndexOf("="c) + 1).Trim()
            Inner = New SqliteConnection("Data Source=" & path.Replace("\", "/"))
        End Sub

        Public Sub Open()
            Try
                Inner.Open()
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class SqlCeCommand
        Public Property CommandText As String
        Public Property Connection As SqlCeConnection

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(c) c.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Return Run(Function(c) New SqlCeDataReader(c.ExecuteReader()))
        End Function

        ' A new SQLite command for each statement, so readers of earlier statements stay open.
        Private Function Run(Of T)(ByVal work As Func(Of SqliteCommand, T)) As T
            Dim cmd As SqliteCommand = Connection.Inner.CreateCommand()
            cmd.CommandText = Translate(CommandText)
            Try
                Return work(cmd)
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Function

        Private Shared ReadOnly Tokens As New Regex("'(?:[^']|'')*'|\d+(?:\.\d+)?|\w+|\s+|.", RegexOptions.Singleline)

        ''' <summary>
        ''' SQL Server Compact's reading of a statement, in SQLite's words: a number followed at once
        ''' by a keyword is two tokens ("0where"); "+" beside a string literal concatenates; the
        ''' bare "dd" of datediff is its unit; a string literal holding a date is stored as
        ''' yyyy-MM-dd HH:mm:ss, so that comparisons, max() and order by follow time.
        ''' </summary>
        Friend Shared Function Translate(ByVal sql As String) As String
            Dim t As List(Of String) = Tokens.Matches(sql).Cast(Of Match)().Select(Function(m) m.Value).ToList()
            Dim code As List(Of Integer) = Enumerable.Range(0, t.Count).Where(Function(i) t(i).Trim() <> "").ToList()
            Dim d As Date
            For k As Integer = 0 To code.Count - 1
                Dim i As Integer = code(k)
                Dim before As String = If(k > 0, t(code(k - 1)), "")
                Dim after As String = If(k < code.Count - 1, t(code(k + 1)), "")
                If Char.IsDigit(t(i)(0)) AndAlso after <> "" AndAlso Char.IsLetter(after(0)) AndAlso code(k + 1) = i + 1 Then
                    t(i) &= " "
                ElseIf t(i) = "+" AndAlso (before.StartsWith("'") OrElse after.StartsWith("'")) Then
                    t(i) = "||"
                ElseIf t(i).ToLower() = "dd" AndAlso before = "(" AndAlso k > 1 AndAlso t(code(k - 2)).ToLower() = "datediff" Then
                    t(i) = "'dd'"
                ElseIf t(i).StartsWith("'") AndAlso ParseDate(t(i).Substring(1, t(i).Length - 2), d) Then
                    t(i) = "'" & d.ToString(StoredDate) & "'"
                End If
            Next
            Return String.Concat(t)
        End Function

        Friend Const StoredDate As String = "yyyy-MM-dd HH:mm:ss"
        Private Shared ReadOnly DateForms() As String = {"G", "d", "HH:mm:ss   dd MMM yyyy", "M-d-yyyy", StoredDate}

        ' The date forms the code writes: general text of the current and en-US cultures, its own
        ' dateToString layout, and '1-1-1970'.
        Friend Shared Function ParseDate(ByVal s As String, ByRef d As Date) As Boolean
            For Each c As CultureInfo In {CultureInfo.CurrentCulture, New CultureInfo("en-US", False), CultureInfo.InvariantCulture}
                If Date.TryParseExact(s, DateForms, c, DateTimeStyles.None, d) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class SqlCeDataReader
        Private ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return Inner.GetValue(i)
            End Get
        End Property

        ' Column names are found whatever their case.
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For i As Integer = 0 To Inner.FieldCount - 1
                    If String.Compare(Inner.GetName(i), name, True) = 0 Then Return Inner.GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Function GetDateTime(ByVal i As Integer) As Date
            Dim v As Object = Inner.GetValue(i)
            Dim d As Date
            If TypeOf v Is Date Then Return CDate(v)
            If SqlCeCommand.ParseDate(CStr(v), d) Then Return d
            Return Date.Parse(CStr(v), CultureInfo.InvariantCulture)
        End Function

        Public Function GetDecimal(ByVal i As Integer) As Decimal
            Return Convert.ToDecimal(Inner.GetValue(i), CultureInfo.InvariantCulture)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return Inner.IsDBNull(i)
        End Function
    End Class

    Public Class SqlCeException
        Inherits Exception

        Private ReadOnly code As Integer

        Friend Sub New(ByVal inner As SqliteException)
            MyBase.New(inner.Message, inner)
            code = CType(inner, Runtime.InteropServices.ExternalException).ErrorCode
        End Sub

        Public ReadOnly Property NativeError As Integer
            Get
                Return code
            End Get
        End Property
    End Class

    ' getdate(): now, in the form dates are stored.
    <SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class GetDateFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Now.ToString(SqlCeCommand.StoredDate)
        End Function
    End Class

    ' datediff(dd, a, b): the day boundaries crossed from a to b.
    <SqliteFunction(Name:="datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class DateDiffFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim a, b As Date
            If Not (SqlCeCommand.ParseDate(CStr(args(1)), a) AndAlso SqlCeCommand.ParseDate(CStr(args(2)), b)) Then Return DBNull.Value
            Return CLng((b.Date - a.Date).TotalDays)
        End Function
    End Class

End Namespace
