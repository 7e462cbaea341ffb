' Stand-in for ADOX (Microsoft ADO Ext. for DDL and Security): only Catalog.Create, which makes the new, empty
' database file that the connection string's Data Source names, for the OleDb stand-in to open, and
' ActiveConnection, the connection that Create leaves open on it.
Imports System.Data.OleDb
Imports Mono.Data.Sqlite

Namespace Global.ADOX

    Friend Class Catalog
        Public ActiveConnection As OleDbConnection

        Public Sub Create(ByVal connectString As String)
            ActiveConnection = New OleDbConnection(connectString)
            Dim fileName As String = ActiveConnection.FileName
            If IO.File.Exists(fileName) Then Throw New OleDbException("Database already exists.", -2147217897)
            SqliteConnection.CreateFile(fileName)
            ActiveConnection.Open()
        End Sub
    End Class

End Namespace
