' Stand-in for SQL Server Compact (System.Data.SqlServerCe) and for the Jet OLE DB provider
' (System.Data.OleDb): neither engine can be had here, so the .sdf and the .mdb are SQLite files,
' opened through Mono.Data.Sqlite. Only the members that Module1 calls. Each reader hands back
' rows already read in full, so the connection holds no pending statement while it is read.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Stubs

    ''' <summary>A SQLite file opened as the engine named by the derived class.</summary>
    Public MustInherit Class SqliteBackedConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(SqlCeDateTime))
            SqliteFunction.RegisterFunction(GetType(JetDateTime))
            SqliteFunction.RegisterFunction(GetType(JetNumber))
        End Sub

        Friend Sqlite As SqliteConnection
        ' The SQL function that turns text into a date as this engine does.
        Friend ReadOnly DateFunction As String
        ' The SQL function that turns text into a number as this engine does, or Nothing to leave it to SQLite.
        Friend ReadOnly NumberFunction As String

        Protected Sub New(dateFunction As String, Optional numberFunction As String = Nothing)
            Me.DateFunction = dateFunction
            Me.NumberFunction = numberFunction
        End Sub

        Public Property ConnectionString As String

        ''' <summary>Opens the file named by Data Source="..." or Data Source=...;</summary>
        Public Sub Open()
            Dim file As String = Regex.Match(ConnectionString, "Data Source\s*=\s*""?([^"";]*)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim builder As New SqliteConnectionStringBuilder With {.DataSource = DesktopPath.Local(file.Trim()), .FailIfMissing = True}
            Sqlite = New SqliteConnection(builder.ToString())
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        ''' <summary>The exception this engine raises for a failure of SQLite, or Nothing to let it through.</summary>
        Friend Overridable Function Fault(ex As Exception) As Exception
            Return Nothing
        End Function
    End Class

    Public MustInherit Class SqliteBackedCommand
        ' SQL Server Compact's catalogue views, answered from SQLite's own.
        Private Const TablesView As String = "(SELECT name AS TABLE_NAME FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%')"
        Private Const ColumnsView As String = "(SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME, lower(trim(substr(p.type, 1, instr(p.type || '(', '(') - 1))) AS DATA_TYPE," &
            " CASE p.""notnull"" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE," &
            " CASE WHEN instr(p.type, '(') > 0 THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH," &
            " p.dflt_value AS COLUMN_DEFAULT, p.cid + 1 AS ORDINAL_POSITION" &
            " FROM main.sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite%')"

        Private ReadOnly text As String
        Private ReadOnly connection As SqliteBackedConnection

        Protected Sub New(sql As String, connection As SqliteBackedConnection)
            text = sql
            Me.connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(command) command.ExecuteNonQuery())
        End Function

        ''' <summary>Runs the engine's SQL on SQLite; a failure comes out as the engine raises it.</summary>
        Friend Function Run(Of T)(work As Func(Of SqliteCommand, T)) As T
            Try
                Dim sql As String = Regex.Replace(text, "INFORMATION_SCHEMA\.TABLES", TablesView, RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "INFORMATION_SCHEMA\.COLUMNS", ColumnsView, RegexOptions.IgnoreCase)
                sql = Regex.Replace(sql, "convert\s*\(\s*datetime\s*,", connection.DateFunction & "(", RegexOptions.IgnoreCase)
                Dim insert As Match = Regex.Match(sql, "^\s*insert\s+into\s+(\w+)", RegexOptions.IgnoreCase)
                If insert.Success Then ConvertOnInsert(insert.Groups(1).Value)
                Using command As New SqliteCommand(sql, connection.Sqlite)
                    Return work(command)
                End Using
            Catch ex As Exception
                Dim fault As Exception = connection.Fault(ex)
                If fault Is Nothing Then Throw
                Throw fault
            End Try
        End Function

        ''' <summary>
        ''' Text inserted into a DateTime column, or into a number column where the engine has a
        ''' number function, is converted as the engine converts it, and the insert fails when it
        ''' is no date or no number: a temporary trigger on the table does it.
        ''' </summary>
        Private Sub ConvertOnInsert(table As String)
            Dim columns As New List(Of String)
            Using info As New SqliteCommand("SELECT name, lower(type) FROM pragma_table_info(@table) WHERE lower(type) IN ('datetime', 'int', 'money', 'float')", connection.Sqlite)
                info.Parameters.AddWithValue("@table", table)
                Using reader As SqliteDataReader = info.ExecuteReader()
                    While reader.Read()
                        Dim convert As String = If(reader.GetString(1) = "datetime", connection.DateFunction, connection.NumberFunction)
                        If convert IsNot Nothing Then columns.Add("[" & reader.GetString(0) & "] = " & convert & "([" & reader.GetString(0) & "])")
                    End While
                End Using
            End Using
            If columns.Count = 0 Then Return
            Using trigger As New SqliteCommand("CREATE TEMP TRIGGER IF NOT EXISTS [" & table & "_convert] AFTER INSERT ON main.[" & table & "]" &
                                               " BEGIN UPDATE [" & table & "] SET " & String.Join(", ", columns) & " WHERE rowid = NEW.rowid; END", connection.Sqlite)
                trigger.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public MustInherit Class SqliteBackedReader
        Private ReadOnly names As New List(Of String)
        Private ReadOnly types As New List(Of Type)
        Private ReadOnly rows As New List(Of Object())
        Private position As Integer = -1

        Protected Sub New(command As SqliteBackedCommand)
            command.Run(Function(sqlite)
                            Using reader As SqliteDataReader = sqlite.ExecuteReader()
                                For i As Integer = 0 To reader.FieldCount - 1
                                    names.Add(reader.GetName(i))
                                    types.Add(reader.GetFieldType(i))
                                Next
                                While reader.Read()
                                    Dim row(reader.FieldCount - 1) As Object
                                    reader.GetValues(row)
                                    rows.Add(row)
                                End While
                            End Using
                            Return rows
                        End Function)
        End Sub

        Public Function Read() As Boolean
            position += 1
            Return position < rows.Count
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return rows(position)(names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)))
            End Get
        End Property

        Public Function GetValue(i As Integer) As Object
            Return rows(position)(i)
        End Function

        Public Function IsDBNull(i As Integer) As Boolean
            Return rows(position)(i) Is DBNull.Value
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return names.Count
            End Get
        End Property

        Public Function GetFieldType(i As Integer) As Type
            Return types(i)
        End Function

        Public Function GetDateTime(i As Integer) As Date
            Return Convert.ToDateTime(rows(position)(i), CultureInfo.InvariantCulture)
        End Function

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>
    ''' Turns text into the value it stands for; other values pass as they are. Text that stands for
    ''' none is returned as the exception, not thrown: Mono.Data.Sqlite makes it the statement's
    ''' error, so the insert fails and is undone.
    ''' </summary>
    Friend MustInherit Class TextFunction
        Inherits SqliteFunction

        Protected MustOverride Function Convert(text As String) As Object

        Public Overrides Function Invoke(args() As Object) As Object
            If TypeOf args(0) IsNot String Then Return args(0)
            Try
                Return Convert(CStr(args(0)))
            Catch ex As FormatException
                Return ex
            End Try
        End Function
    End Class

    ''' <summary>Turns text into a date, stored as SQLite's ISO text.</summary>
    Friend MustInherit Class DateFunction
        Inherits TextFunction

        Protected MustOverride Function Parse(text As String) As Date

        Protected Overrides Function Convert(text As String) As Object
            Return Parse(text).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>SQL Server Compact: month/day/year, two-digit years up to 2049; blank text is the zero date, 1900-01-01.</summary>
    <SqliteFunction(Name:="SQLCE_DATETIME", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class SqlCeDateTime
        Inherits DateFunction

        Private Shared ReadOnly MonthDayYear As CultureInfo = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)

        Shared Sub New()
            MonthDayYear.DateTimeFormat.Calendar.TwoDigitYearMax = 2049
        End Sub

        Protected Overrides Function Parse(text As String) As Date
            If text.Trim() = "" Then Return New Date(1900, 1, 1)
            Return Date.ParseExact(text.Trim(), {"M/d/yy", "M/d/yyyy"}, MonthDayYear, DateTimeStyles.None)
        End Function
    End Class

    ''' <summary>Jet: as the current culture reads dates.</summary>
    <SqliteFunction(Name:="JET_DATETIME", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateTime
        Inherits DateFunction

        Protected Overrides Function Parse(text As String) As Date
            Return Date.Parse(text, CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>Jet: as the current culture reads numbers.</summary>
    <SqliteFunction(Name:="JET_NUMBER", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetNumber
        Inherits TextFunction

        Protected Overrides Function Convert(text As String) As Object
            Return Double.Parse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture)
        End Function
    End Class
End Namespace

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Inherits Global.Stubs.SqliteBackedConnection

        Public Sub New()
            MyBase.New("SQLCE_DATETIME")
        End Sub
    End Class

    Public Class SqlCeCommand
        Inherits Global.Stubs.SqliteBackedCommand

        Public Sub New(sql As String, connection As SqlCeConnection)
            MyBase.New(sql, connection)
        End Sub

        Public Function ExecuteReader() As SqlCeDataReader
            Return New SqlCeDataReader(Me)
        End Function
    End Class

    Public Class SqlCeDataReader
        Inherits Global.Stubs.SqliteBackedReader

        Friend Sub New(command As SqlCeCommand)
            MyBase.New(command)
        End Sub
    End Class
End Namespace

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Inherits Global.Stubs.SqliteBackedConnection

        ' Jet's DB_E_NOTABLE, for a table that does not exist, and E_FAIL for any other failure.
        Private Const NoTable As Integer = -2147217865
        Private Const Failed As Integer = -2147467259

        Public Sub New()
            MyBase.New("JET_DATETIME", "JET_NUMBER")
        End Sub

        Friend Overrides Function Fault(ex As Exception) As Exception
            Return New OleDbException(ex.Message, If(ex.Message.Contains("no such table"), NoTable, Failed))
        End Function
    End Class

    Public Class OleDbCommand
        Inherits Global.Stubs.SqliteBackedCommand

        Public Sub New(sql As String, connection As OleDbConnection)
            MyBase.New(sql, connection)
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Me)
        End Function
    End Class

    Public Class OleDbDataReader
        Inherits Global.Stubs.SqliteBackedReader

        Friend Sub New(command As OleDbCommand)
            MyBase.New(command)
        End Sub
    End Class

    Public Class OleDbException
        Inherits Global.System.Runtime.InteropServices.ExternalException

        Public Sub New(message As String, errorCode As Integer)
            MyBase.New(message, errorCode)
        End Sub
    End Class
End Namespace
