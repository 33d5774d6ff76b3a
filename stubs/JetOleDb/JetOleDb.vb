' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0) behind System.Data.OleDb, which Mono does
' not implement. It is linked into the part that uses it and shadows the framework's classes there, with the
' members that part calls. An Access .mdb file cannot be made here, so each "database" is a plain-text file
' (still named *.mdb) in this format (UTF-8):
'   # a comment; blank lines are skipped too
'   [S_T]                                 a line holding a name in brackets starts a table
'   S_ID<TAB>S_SECTIONNAME<TAB>S_STARTNODE  the next line names its columns, separated by tabs
'   1<TAB>Z13270.100433<TAB>M100            every further line until the next table is one row
' A command of the form  SELECT <col>, <col> FROM <table> WHERE [<col>] = ?  is evaluated on that text with
' its one positional parameter; text is compared without regard to case, as Jet compares it.
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDbConnection

        Private m_state As ConnectionState = ConnectionState.Closed
        Friend m_lines() As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String Implements IDbConnection.ConnectionString

        Public ReadOnly Property State As ConnectionState Implements IDbConnection.State
            Get
                Return m_state
            End Get
        End Property

        Public Sub Open() Implements IDbConnection.Open
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim file As String = CStr(builder("Data Source"))
            If Not IO.File.Exists(file) Then
                Throw New InvalidOperationException("Could not find file '" & file & "'.")
            End If
            m_lines = IO.File.ReadAllLines(file)
            m_state = ConnectionState.Open
        End Sub

        Public Sub Close() Implements IDbConnection.Close
            m_state = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public ReadOnly Property ConnectionTimeout As Integer Implements IDbConnection.ConnectionTimeout
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property Database As String Implements IDbConnection.Database
            Get
                Return ""
            End Get
        End Property

        Public Sub ChangeDatabase(ByVal databaseName As String) Implements IDbConnection.ChangeDatabase
            Throw New NotSupportedException()
        End Sub

        Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
            Throw New NotSupportedException()
        End Function

        Public Function BeginTransaction(ByVal il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
            Throw New NotSupportedException()
        End Function

        Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend m_values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            m_values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Private m_sql As String
        Private m_connection As OleDbConnection

        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_sql = cmdText
            m_connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            If m_connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open connection.")
            Dim m As Match = Regex.Match(m_sql, "^\s*SELECT\s+(.+?)\s+FROM\s+\[?(\w+)\]?\s+WHERE\s+\[([^\]]+)\]\s*=\s*\?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("Syntax not supported by the stand-in: " & m_sql)
            If Parameters.m_values.Count <> 1 Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            Dim value As String = Convert.ToString(Parameters.m_values(0))

            ' Finds the table: its header line, then its column line, then rows up to the next table.
            Dim columns() As String = Nothing
            Dim rows As New List(Of String())
            Dim inTable As Boolean = False
            For Each line As String In m_connection.m_lines
                If line.Trim = "" OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.TrimEnd.EndsWith("]") Then
                    inTable = String.Equals(line.Trim.Trim("["c, "]"c), m.Groups(2).Value, StringComparison.OrdinalIgnoreCase)
                ElseIf inTable AndAlso columns Is Nothing Then
                    columns = line.Split(ControlChars.Tab)
                ElseIf inTable Then
                    rows.Add(line.Split(ControlChars.Tab))
                End If
            Next
            If columns Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine cannot find the input table or query '" & m.Groups(2).Value & "'.")

            Dim selected As New List(Of String)
            For Each name As String In m.Groups(1).Value.Split(","c)
                selected.Add(name.Trim.Trim("["c, "]"c))
            Next
            selected.Add(m.Groups(3).Value)
            Dim index As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each name As String In selected
                Dim i As Integer = Array.FindIndex(columns, Function(c) String.Equals(c.Trim, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New InvalidOperationException("No value given for one or more required parameters.")
                index(name) = i
            Next

            Dim result As New List(Of Dictionary(Of String, String))
            Dim where As Integer = index(m.Groups(3).Value)
            For Each row As String() In rows
                If where < row.Length AndAlso String.Equals(row(where), value, StringComparison.OrdinalIgnoreCase) Then
                    Dim record As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each name As String In selected
                        record(name) = If(index(name) < row.Length, row(index(name)), "")
                    Next
                    result.Add(record)
                End If
            Next
            Return New OleDbDataReader(result)
        End Function
    End Class

    Public Class OleDbDataReader
        Private m_rows As List(Of Dictionary(Of String, String))
        Private m_position As Integer = -1

        Friend Sub New(ByVal rows As List(Of Dictionary(Of String, String)))
            m_rows = rows
        End Sub

        Public Function Read() As Boolean
            m_position += 1
            Return m_position < m_rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return m_rows(m_position)(name)
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

End Namespace
