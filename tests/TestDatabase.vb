Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The database and log beside the running program, where DataLayer keeps them, and ways to set them up.
''' </summary>
Module TestDatabase

    ''' <summary>The program's folder as a program's BaseDirectory gives it, ending in a separator.</summary>
    Private ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
    Public ReadOnly DbPath As String = ProgramFolder & "winfail2ban.mdb"
    Public ReadOnly LogPath As String = ProgramFolder & "log.txt"

    ''' <summary>
    ''' DataLayer keeps one connection for the life of its program, so each job runs as a program of its own
    ''' would; it may hand back a result with SetData("result", …).
    ''' </summary>
    Public Function RunAsNewProgram(ByVal job As CrossAppDomainDelegate) As Object
        Dim setup As AppDomainSetup = AppDomain.CurrentDomain.SetupInformation
        setup.ApplicationBase = ProgramFolder
        Dim program As AppDomain = AppDomain.CreateDomain("program", Nothing, setup)
        Try
            program.DoCallBack(job)
            Return program.GetData("result")
        Finally
            AppDomain.Unload(program)
        End Try
    End Function

    Public Sub RemoveDatabase()
        IO.File.Delete(DbPath)
        IO.File.Delete(LogPath)
    End Sub

    ''' <summary>A database as DataLayer makes it: its first InsertAttack creates the file and its tables.</summary>
    Public Sub CreateDatabase()
        RemoveDatabase()
        RunAsNewProgram(AddressOf InsertFirstAttack)
    End Sub

    Public Sub InsertFirstAttack()
        Dim db As New DBClass
        db.InsertAttack("192.0.2.1", 1, Now)
    End Sub

    ''' <summary>Runs SQL on the database file itself, the values as its parameters; gives the first value.</summary>
    Public Function Sql(ByVal statement As String, ByVal ParamArray values() As Object) As Object
        Using connection As New SqliteConnection("Data Source=" & DbPath)
            connection.Open()
            Using command As New SqliteCommand(statement, connection)
                For Each value As Object In values
                    command.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function
End Module
