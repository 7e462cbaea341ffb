' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0) behind System.Data.OleDb, which Mono does
' not have: only what DataLayer's MDB.vb calls. The database file is kept by SQLite through Mono.Data.Sqlite,
' and the Jet SQL that MDB.vb sends is turned into SQLite's. Compiled into DataLayer, where it wins over
' System.Data's own OleDb types.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Enum OleDbType
        [Integer]
        [Date]
        VarWChar
    End Enum

    Friend Class OleDbException
        Inherits Runtime.InteropServices.ExternalException

        Public Sub New(ByVal message As String, ByVal errorCode As Integer)
            MyBase.New(message, errorCode)
        End Sub
    End Class

    Friend Class OleDbConnection
        Friend ReadOnly FileName As String
        Friend Sqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetDateDiff))
            SqliteFunction.RegisterFunction(GetType(JetNow))
        End Sub

        Public Sub New(ByVal connectionString As String)
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            FileName = CStr(builder("Data Source"))
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        ''' <summary>Jet creates no file on open: a missing one fails with Jet's own message.</summary>
        Public Sub Open()
            If Not IO.File.Exists(FileName) Then Throw New OleDbException("Could not find file '" & FileName & "'.", -2147467259)
            Sqlite = New SqliteConnection("Data Source=" & FileName)
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub
    End Class

    Friend Class OleDbParameter
        Public Property Value As Object
    End Class

    Friend Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Overloads Function Add(ByVal name As String, ByVal type As OleDbType, Optional ByVal size As Integer = 0) As OleDbParameter
            Dim parameter As New OleDbParameter
            Add(parameter)
            Return parameter
        End Function
    End Class

    Friend Class OleDbCommand
        Private ReadOnly Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(command) command.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar() As Object
            Return Run(Function(command) command.ExecuteScalar())
        End Function

        Public Sub Dispose()
        End Sub

        ''' <summary>Runs the statement in SQLite; its errors come out as Jet's, a missing table as -2147217865.</summary>
        Friend Function Run(Of T)(ByVal execute As Func(Of SqliteCommand, T)) As T
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command needs an open connection.")
            End If
            ' Jet's "int IDENTITY" numbers itself; "?" parameters bind in order as they are added.
            Dim sql As String = Regex.Replace(CommandText, "\bint\s+IDENTITY(\s+NOT\s+NULL)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            Using command As New SqliteCommand(sql, Connection.Sqlite)
                For Each parameter As OleDbParameter In Parameters
                    command.Parameters.Add(New SqliteParameter With {.Value = parameter.Value})
                Next
                Try
                    Return execute(command)
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, If(ex.Message.Contains("no such table"), -2147217865, -2147217900))
                End Try
            End Using
        End Function
    End Class

    Friend Class OleDbDataAdapter
        Private ReadOnly SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return SelectCommand.Run(Function(command) New SqliteDataAdapter(command).Fill(dataTable))
        End Function
    End Class

    ''' <summary>Jet's DATEDIFF(interval, date1, date2), as Visual Basic's DateDiff counts it.</summary>
    <SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateDiff
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim culture = Globalization.CultureInfo.InvariantCulture
            Return DateDiff(CStr(args(0)), Date.Parse(CStr(args(1)), culture), Date.Parse(CStr(args(2)), culture))
        End Function
    End Class

    ''' <summary>Jet's Now(): the local date and time.</summary>
    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class JetNow
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Now
        End Function
    End Class

End Namespace
