' Stand-in for SQL Server and its OLE DB provider: the OleDb classes this application calls,
' handing on to SQLite through Mono.Data.Sqlite. The connection string's Provider is dropped;
' "?" parameters are bound by position, as OLE DB binds them.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(connectionString As String)
            Connection = New SqliteConnection(Regex.Replace(connectionString, "Provider=[^;]*;", "", RegexOptions.IgnoreCase))
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Friend ReadOnly Command As SqliteCommand

        Public Sub New(commandText As String, connection As OleDbConnection)
            Command = New SqliteCommand(commandText, connection.Connection)
        End Sub

        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return Command.Parameters
            End Get
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Command.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Command.Dispose()
        End Sub
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly Reader As SqliteDataReader

        Friend Sub New(reader As SqliteDataReader)
            Me.Reader = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return Reader(name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Reader.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly SelectCommand As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ''' <summary>
        ''' This returns the table's whole row count, including rows it held before, while the
        ''' library's Fill returns the rows it added; the library also opens a closed connection
        ''' itself, which this stub leaves to the caller.
        ''' </summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Using reader = SelectCommand.Command.ExecuteReader()
                dataTable.Load(reader)
            End Using
            Return dataTable.Rows.Count
        End Function
    End Class

End Namespace
