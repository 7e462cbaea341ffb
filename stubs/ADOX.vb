' Stand-in for ADOX (Microsoft ADO Ext. for DDL and Security): only Catalog.Create, which makes the new, empty
' database file that the connection string's Data Source names, for the OleDb stand-in to open.
Imports System.Data.OleDb
Imports Mono.Data.Sqlite

Namespace Global.ADOX

    Friend Class Catalog

        Public Sub Create(ByVal connectString As String)
            Dim fileName As String = New OleDbConnection(connectString).FileName
            If IO.File.Exists(fileName) Then Throw New OleDbException("Database already exists.", -2147217897)
            SqliteConnection.CreateFile(fileName)
        End Sub
    End Class

End Namespace
