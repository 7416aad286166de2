' Stand-in for the SQL Server OLE DB provider, which can't be had here. These global-namespace
' classes bind before System.Data.OleDb and hand the SQL and its positional "?" parameters
' unchanged to SQLite. The Provider entry of the connection string is dropped; the rest names
' the SQLite database file.
Imports System.Data.Common
Imports System.Data.SQLite

Public Class OleDbConnection
    Implements IDisposable

    Friend ReadOnly Connection As SQLiteConnection

    Public Sub New(ByVal connectionString As String)
        Dim builder As New DbConnectionStringBuilder()
        builder.ConnectionString = connectionString
        builder.Remove("Provider")
        Connection = New SQLiteConnection(builder.ConnectionString)
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Close()
        Connection.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub

End Class

Public Class OleDbCommand
    Implements IDisposable

    Private ReadOnly Command As SQLiteCommand

    Public Sub New(ByVal commandText As String, ByVal conn As OleDbConnection)
        Command = New SQLiteCommand(commandText, conn.Connection)
    End Sub

    Public ReadOnly Property Parameters As OleDbParameterCollection
        Get
            Return New OleDbParameterCollection(Command.Parameters)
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

''' <summary>
''' OLE DB binds "?" by position and ignores the names, so only the values are handed on: SQLite
''' would keep one parameter of each name.
''' </summary>
Public Class OleDbParameterCollection

    Private ReadOnly Parameters As SQLiteParameterCollection

    Friend Sub New(ByVal parameters As SQLiteParameterCollection)
        Me.Parameters = parameters
    End Sub

    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Parameters.AddWithValue(Nothing, value)
    End Sub

End Class

Public Class OleDbDataReader
    Implements IDisposable

    Private ReadOnly Reader As SQLiteDataReader

    Friend Sub New(ByVal reader As SQLiteDataReader)
        Me.Reader = reader
    End Sub

    Public ReadOnly Property HasRows As Boolean
        Get
            Return Reader.HasRows
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Object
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
