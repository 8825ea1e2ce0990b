' Stand-in for the Windows-only Jet OLE DB provider: the few OleDb classes that DB_Connection calls,
' handing the work to SQLite. The database file is an SQLite file under the name Jet would open.
Public Class OleDbConnection
    Inherits SqliteConnection

    ''' <summary>
    ''' Keeps only Data Source from a Jet string, with "\" turned into "/", and opens that file
    ''' read-write without creating it, so a missing database fails on Open as Jet does.
    ''' </summary>
    Public Overrides Property ConnectionString As String
        Get
            Return MyBase.ConnectionString
        End Get
        Set(value As String)
            Dim jet As New DbConnectionStringBuilder With {.ConnectionString = value}
            Dim file As Object = Nothing
            jet.TryGetValue("Data Source", file)
            MyBase.ConnectionString = New SqliteConnectionStringBuilder With {
                .DataSource = Convert.ToString(file).Replace("\", "/"), .Mode = SqliteOpenMode.ReadWrite}.ToString()
        End Set
    End Property
End Class

Public Class OleDbCommand
    Inherits SqliteCommand

    ' SQLite reads Jet's [@A1] placeholder as a column name, so it becomes @A1.
    Public Sub New(cmdText As String, connection As OleDbConnection)
        MyBase.New(Regex.Replace(cmdText, "\[(@\w+)\]", "$1"), connection)
    End Sub
End Class

Public Class OleDbDataAdapter
    Inherits DbDataAdapter
End Class

' The provider's builder makes an adapter's commands for Update, which DB_Connection never calls,
' so this one only keeps the adapter it is given.
Public Class OleDbCommandBuilder
    Public ReadOnly DataAdapter As OleDbDataAdapter

    Public Sub New(adapter As OleDbDataAdapter)
        DataAdapter = adapter
    End Sub
End Class
