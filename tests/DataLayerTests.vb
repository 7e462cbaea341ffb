''' <summary>
''' Each test rebuilds the database, runs DBClass calls through RunAsNewProgram, then reads the file
''' directly with Sql. A first InsertAttack on a missing file is expected to create the file, the
''' tables and the log without recording its row, while an existing file without tables gets them
''' and keeps the row.
''' </summary>
Public Class DataLayerTests

    ''' <summary>
    ''' A fixed time rather than Now, so the stored AttackDate can be matched exactly afterwards.
    ''' </summary>
    Private Shared ReadOnly AttackTime As New Date(2026, 12, 1, 10, 30, 0)

    <Fact>
    Public Sub CheckDB_PassesQuietlyOnAnExistingDatabase()
        CreateDatabase()
        ' Removing the log means any entry found afterwards was written by CheckDB.
        IO.File.Delete(LogPath)

        ' A prompt would wait for an answer that never comes.
        Dim check As New Threading.Thread(Sub() RunAsNewProgram(AddressOf CheckDatabase)) With {.IsBackground = True}
        ' As a background thread it cannot keep the test process alive if CheckDB hangs.
        check.Start()
        Assert.True(check.Join(TimeSpan.FromSeconds(60)), "CheckDB asked to create an existing database")
        Assert.False(IO.File.Exists(LogPath))
    End Sub

    Private Shared Sub CheckDatabase()
        Dim db As New DBClass
        db.CheckDB()
    End Sub

    <Fact>
    Public Sub InsertAttack_RecordsOneRow()
        CreateDatabase()

        RunAsNewProgram(AddressOf RecordAttack)

        ' One row, not two: the InsertAttack that created the file is expected to have recorded
        ' nothing.
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Attacks"))
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Attacks WHERE IPAddress = ? AND Plugin = 3 AND AttackDate = ?", "192.0.2.2", AttackTime))
    End Sub

    Private Shared Sub RecordAttack()
        Dim db As New DBClass
        db.InsertAttack("192.0.2.2", 3, AttackTime)
    End Sub

    <Fact>
    Public Sub CheckIP_CountsThatAddressesAttacksWithinTheMinutes()
        CreateDatabase()

        ' With 10 minutes only the row at Now counts, giving 1; with 60 the row 30 minutes old
        ' joins it, giving 2; the other address's row counts in neither.
        Assert.Equal(New Long() {1, 2}, RunAsNewProgram(AddressOf CountRecentAttacks))
    End Sub

    Private Shared Sub CountRecentAttacks()
        Dim db As New DBClass
        db.InsertAttack("192.0.2.3", 1, Now)
        db.InsertAttack("192.0.2.3", 2, Now.AddMinutes(-30))
        db.InsertAttack("192.0.2.4", 1, Now)
        AppDomain.CurrentDomain.SetData("result", New Long() {db.CheckIP("192.0.2.3", 10), db.CheckIP("192.0.2.3", 60)})
    End Sub

    <Fact>
    Public Sub CheckIP_IsZeroForAWhiteListedAddress()
        CreateDatabase()
        Sql("INSERT INTO WhiteList (IPAddress, Note, InsertDate) VALUES (?, ?, ?)", "192.0.2.5", "office", Now)

        Assert.Equal(0L, RunAsNewProgram(AddressOf CountWhiteListedAttacks))
    End Sub

    Private Shared Sub CountWhiteListedAttacks()
        Dim db As New DBClass
        db.InsertAttack("192.0.2.5", 1, Now)
        AppDomain.CurrentDomain.SetData("result", db.CheckIP("192.0.2.5", 10))
    End Sub

    <Fact>
    Public Sub EmptyAndOverlongAddresses_AreIgnored()
        CreateDatabase()
        ' Put in directly, so a zero for this address shows it was refused rather than absent.
        Sql("INSERT INTO Attacks (IPAddress, Plugin, AttackDate) VALUES (?, 1, ?)", "2001:db8::1:2:3:4", Now)

        Assert.Equal(New Long() {0, 0}, RunAsNewProgram(AddressOf UseBadAddresses))
        ' Still only the directly inserted row, so neither InsertAttack added one.
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Attacks"))
    End Sub

    Private Shared Sub UseBadAddresses()
        Dim db As New DBClass
        db.InsertAttack("", 1, Now)
        db.InsertAttack("2001:db8::1:2:3:4", 1, Now)
        AppDomain.CurrentDomain.SetData("result", New Long() {db.CheckIP("", 10), db.CheckIP("2001:db8::1:2:3:4", 10)})
    End Sub

    <Fact>
    Public Sub MissingDatabase_IsCreatedByInsertAttack_WithItsTablesAndLog()
        RemoveDatabase()

        RunAsNewProgram(AddressOf InsertFirstAttack)

        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM Attacks"))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM BlackList") + Sql("SELECT COUNT(*) FROM WhiteList"))
        ' Each plugin shows as its name and ID, with the rows joined by commas.
        Assert.Equal("RDP 1, MSSQL 2, FTP 3", Sql("SELECT group_concat(PluginName || ' ' || PluginID, ', ') FROM Plugins"))
        Dim log As String = IO.File.ReadAllText(LogPath)
        Assert.Contains("WinFail2Ban: Database File created succesfully !", log)
        Assert.Contains("WinFail2Ban: Database Schema created succesfully !", log)
    End Sub

    <Fact>
    Public Sub MissingTables_AreCreated_AndTheAttackStillRecorded()
        RemoveDatabase()
        ' An empty file passes the existence check in OleDbConnection.Open, so only the tables
        ' need creating, not the file.
        IO.File.Create(DbPath).Dispose()

        RunAsNewProgram(AddressOf RecordAttack)

        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Attacks"))
        Assert.Equal(3L, Sql("SELECT COUNT(*) FROM Plugins"))
    End Sub
End Class
