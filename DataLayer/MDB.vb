' Records and counts attack attempts in a Jet (Access) database file in the application folder,
' using OleDb. The insert, count and fill functions share one module-level connection. They create
' it on first use and, while the stay-connected flag is True, leave it open between calls. If the
' file is missing, the insert and count functions create it through ADOX, along with four tables
' and seeded plugin rows. A statement that fails with the missing-table error code rebuilds the
' schema and runs once more. Most errors are appended to log.txt and turned into False or 0, but
' the count query passes on errors other than a missing file.
Imports System
Imports System.Xml.Schema
Imports System.Data
Imports System.Data.OleDb

Imports System.IO


Module MDB

    ''' <summary>
    ''' Shared connection, created on first use by MDBInsertIP, MDBCheckIP or MDBFillTable;
    ''' StartConn and StopConn act on it, so neither works before it exists.
    ''' </summary>
    Dim MDBConn As OleDbConnection
#Region "Variables"
    ''' <summary>
    ''' Full path of the database file: the application base directory plus the file name;
    ''' ConnectionString and the missing-file checks both compare against it.
    ''' </summary>
    Private Priv_MDBFileName As String = AppDomain.CurrentDomain.BaseDirectory & "winfail2ban.mdb"
    ''' <summary>
    ''' While True, the insert, count and fill functions leave the shared connection open after each
    ''' call instead of calling StopConn.
    ''' </summary>
    Private Priv_MDBStayConnected As Boolean = True


    ''' <summary>
    ''' Holds the full text of the most recent exception caught in this module.
    ''' </summary>
    Private MDBLastLog As String = ""
#End Region
#Region "GENERIC PRIVATE"
    ''' <summary>
    ''' Creates the file first, then builds the schema over a new connection. Any failure is logged
    ''' and swallowed, so callers go on and report their own False or 0.
    ''' </summary>
    Private Sub CreateDB(ByVal dbPath As String)

        Try

            Dim cat As New ADOX.Catalog

            ' Create Database
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbPath)
            cat.ActiveConnection.Close()

            TextFileLogging("Database File created succesfully !")
            'Populate the Tables

            Dim MDBConn As New OleDbConnection(ConnectionString)
            ' This is the local connection declared just above, not the shared module field;
            ' CreateTableSchema opens it, and it is closed once the schema stands.
            CreateTableSchema(MDBConn)
            MDBConn.Close()

            TextFileLogging("Database Schema created succesfully !")

        Catch ex As Exception

            TextFileLogging("Create Database fail" & vbCrLf & ex.Message)
            MDBLastLog = ex.ToString

        End Try

    End Sub
    Private Sub CreateTableSchema(ByVal MDBConn As OleDbConnection)

        Dim cmd As New OleDbCommand
        If MDBConn.State <> ConnectionState.Open Then MDBConn.Open()
        Try
            Dim strSQL As String
            ' IPAddress columns are 15 characters wide, matching the length checks in MDBInsertIP
            ' and MDBCheckIP.
            strSQL = "CREATE TABLE Attacks ( [ID] int IDENTITY  NOT NULL , [IPAddress] varchar(15) NOT NULL , [Plugin] int NOT NULL , [AttackDate] datetime NOT NULL )"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()


            strSQL = "CREATE TABLE BlackList ( [ID] int IDENTITY  NOT NULL , [IPAddress] varchar(15) NOT NULL , [Note] varchar(50) NULL , [BannedDate] datetime NOT NULL )"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()

            strSQL = "CREATE TABLE WhiteList ( [ID] int IDENTITY  NOT NULL , [IPAddress] varchar(15) NOT NULL , [Note] varchar(50) NULL , [InsertDate] datetime NOT NULL )"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()

            strSQL = "CREATE TABLE Plugins ( [ID] int IDENTITY  NOT NULL , [PluginName] varchar(15) NOT NULL , [PluginID] int NOT NULL  )"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()


            ' Seeds the plugin names RDP, MSSQL and FTP with the numbers 1, 2 and 3.
            strSQL = "INSERT INTO [Plugins] ([PluginName],[PluginID]) VALUES ('RDP', 1)"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()

            strSQL = "INSERT INTO [Plugins] ([PluginName],[PluginID]) VALUES ('MSSQL', 2)"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()

            strSQL = "INSERT INTO [Plugins] ([PluginName],[PluginID]) VALUES ('FTP', 3)"
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.ExecuteNonQuery()

        Catch ex As OleDbException
            ' The first statement that throws ends the run: the exception is logged and the
            ' statements after it are not executed, while the connection stays open.
            TextFileLogging(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Treats any failure to open as a missing database. On success the connection is left open, so
    ''' the caller must close it.
    ''' </summary>
    Private Function CheckDBExistance(ByVal MDBConn As OleDbConnection) As Boolean

        Try
            MDBConn.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' For example, with the default path this gives "Provider=Microsoft.Jet.OLEDB.4.0;Data
    ''' Source=" followed by the base directory and winfail2ban.mdb. An empty file name yields the
    ''' text "Missing File Name", which Replace leaves unchanged.
    ''' </summary>
    Private Function ConnectionString() As String


        If Priv_MDBFileName = "" Then
            ConnectionString = "Missing File Name"
        Else
            ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=%filename%;"
        End If

        ConnectionString = Replace(ConnectionString, "%filename%", Priv_MDBFileName)
    End Function

#End Region
#Region "PUBLIC FUNC"
    ''' <summary>
    ''' Returns True only when the file opens. Otherwise the user is asked whether to create it, and
    ''' False is returned even after creation. Only OleDbException is caught here.
    ''' </summary>
    Public Function MDBTestConnection() As Boolean
        Try
            Dim MDBConn As OleDbConnection

            If Priv_MDBFileName = "" Then
                TextFileLogging("Missing parameters")
                Return False
            End If
            MDBConn = New OleDbConnection(ConnectionString())

            If CheckDBExistance(MDBConn) = False Then

                If MsgBox("Database doesn't exist, do you want to create it now ?", MsgBoxStyle.YesNo, "WinFail2Ban") = MsgBoxResult.Yes Then
                    CreateDB(Priv_MDBFileName)
                    MDBConn.Close()
                Else
                    MDBConn.Close()
                    TextFileLogging("DB Missing")
                End If


                Return False
            End If

            MDBConn.Close()
            Return True


        Catch ex As OleDbException

            MDBLastLog = ex.ToString
            TextFileLogging("Connection failed" & vbCrLf & MDBLastLog)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Open errors are kept in MDBLastLog rather than thrown, so a failed open shows up only when
    ''' the next command runs.
    ''' </summary>
    Public Sub StartConn()
        Try
            MDBConn.Open()
        Catch ex As Exception
            MDBLastLog = ex.ToString
        End Try
    End Sub
    Public Sub StopConn()
        Try
            If MDBConn.State = ConnectionState.Open Then MDBConn.Close()
        Catch ex As Exception
            MDBLastLog = ex.ToString
        End Try
    End Sub


    Public Function MDBInsertIP(ByVal IPAddress As String, ByVal Plugin As Integer, ByVal AttackDate As Date) As Boolean

        Dim strSQL As String = ""
        Dim cmd As OleDbCommand

        Try
            ' 15 characters fits the longest dotted IPv4 address, 255.255.255.255. Exit Function
            ' leaves the Boolean result at its default, False.
            If IPAddress = "" Or Len(IPAddress) > 15 Then Exit Function

            ' OleDb binds the ? markers by position, so the three parameters below must be added
            ' in this same column order; their names are ignored.
            strSQL = "INSERT INTO [Attacks]([IPAddress], [Plugin], [AttackDate]) VALUES(?, ?, ?)"

            If MDBConn Is Nothing Then

                MDBConn = New OleDbConnection(ConnectionString)
                MDBConn.Open()

            ElseIf MDBConn.State <> ConnectionState.Open Then

                StartConn()
            End If

            'Control DB existance
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.Parameters.Add("?", OleDbType.VarWChar, 15).Value = IPAddress
            cmd.Parameters.Add("?", OleDbType.Integer).Value = Plugin
            cmd.Parameters.Add("?", OleDbType.Date).Value = AttackDate
            Try
                cmd.ExecuteNonQuery()
                'Not existiing, let's create the table
            Catch errdbNotExists As OleDbException
                'Missing Table
                If errdbNotExists.ErrorCode = -2147217865 Then
                    CreateTableSchema(MDBConn)
                    If strSQL <> "" Then
                        Try
                            cmd.CommandText = strSQL
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw
                        End Try
                    End If
                Else
                    Throw
                End If

            End Try
            cmd.Dispose()
            If Priv_MDBStayConnected = False Then StopConn()
            Return True
        Catch ex As Exception
            ' A missing file is recognised only by this exact message text. The database is then
            ' created, but the attack row is not inserted, and False is returned.
            If ex.Message = "Could not find file '" & Priv_MDBFileName & "'." Then
                CreateDB(Priv_MDBFileName)
            Else
                TextFileLogging(ex.ToString)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns how many attacks from the address fall inside the time window, or 0 for an empty or
    ''' too-long address.
    ''' </summary>
    Public Function MDBCheckIP(ByVal IPAddress As String, ByVal TimeThreshold As Integer) As Long
        Try
            Dim strSQL As String = ""
            Dim cmd As OleDbCommand
            Dim records As Long
            If IPAddress = "" Or Len(IPAddress) > 15 Then Return 0

            ' "n" makes DATEDIFF count minutes, so a TimeThreshold of 10 counts attacks from the
            ' last 10 minutes. Any address listed in WhiteList always counts 0.
            strSQL = "SELECT COUNT(IPAddress) FROM [Attacks]  WHERE IPAddress = ? AND DATEDIFF(""n"", AttackDate, Now()) < " & TimeThreshold & " AND (IPAddress NOT IN (SELECT IPAddress FROM WhiteList))"


            If MDBConn Is Nothing Then
                MDBConn = New OleDbConnection(ConnectionString)
                MDBConn.Open()
            ElseIf MDBConn.State <> ConnectionState.Open Then
                StartConn()
            End If

            'Control DB existance
            cmd = New OleDbCommand(strSQL, MDBConn)
            cmd.Parameters.Add("?", OleDbType.VarWChar, 15).Value = IPAddress
            Try
                ' The COUNT result comes back as a single scalar and is widened to Long.
                records = cmd.ExecuteScalar

                'Not existiing, let's create the table
            Catch errdbNotExists As OleDbException
                'Missing Table
                If errdbNotExists.ErrorCode = -2147217865 Then
                    CreateTableSchema(MDBConn)

                    If strSQL <> "" Then
                        Try
                            cmd.CommandText = strSQL
                            records = cmd.ExecuteScalar
                        Catch ex As Exception
                            Throw
                        End Try
                    End If
                Else
                    Throw
                End If

            End Try
            cmd.Dispose()
            If Priv_MDBStayConnected = False Then StopConn()


            Return records

        Catch ex As Exception
            ' A missing file is created and holds no attacks yet; any other error goes on to the caller,
            ' as a count of 0 would pass an attacking address as clean.
            MDBLastLog = ex.ToString
            If ex.Message = "Could not find file '" & Priv_MDBFileName & "'." Then CreateDB(Priv_MDBFileName) Else Throw
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Adds the rows of a SELECT to the given table; failures are logged, and the table keeps what it had.
    ''' </summary>
    Public Function MDBFillTable(ByVal Table As DataTable, ByVal strSQL As String) As Boolean
        Try
            ' Opens the shared connection directly rather than through StartConn, so an open
            ' failure reaches the catch below and is logged.
            If MDBConn Is Nothing Then MDBConn = New OleDbConnection(ConnectionString)
            If MDBConn.State <> ConnectionState.Open Then MDBConn.Open()

            Dim adapter As New OleDbDataAdapter(strSQL, MDBConn)
            adapter.Fill(Table)
            If Priv_MDBStayConnected = False Then StopConn()
            Return True

        Catch ex As Exception
            TextFileLogging(ex.ToString)
            Return False
        End Try
    End Function
#End Region
#Region "Logging"
    ''' <summary>
    ''' FileSystemObject mode 8 appends, and True creates log.txt when absent. Each entry is a
    ''' timestamp, the message and a dashed separator. Errors while logging are swallowed.
    ''' </summary>
    Public Function TextFileLogging(ByVal MessageString As String)
        Dim FSO As Object
        Dim MyFile As Object
        Try
            FSO = CreateObject("Scripting.FileSystemObject")
            MyFile = FSO.OpenTextFile(AppDomain.CurrentDomain.BaseDirectory & "\log.txt", 8, True)
            MyFile.writeline(Now & vbCrLf & "WinFail2Ban: " & MessageString & vbCrLf & "-------------------------")
            MyFile.Close()
        Catch ex As Exception

        End Try

    End Function
#End Region

End Module
