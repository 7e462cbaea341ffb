''' <summary>
''' Passes attack inserts, recent-attack counts, the database check and table fills straight to the
''' MDB module, dropping the Boolean results of the insert, check and fill calls.
''' </summary>
Public Class DBClass

    Public Sub InsertAttack(ByVal ipaddress As String, ByVal plugin As Integer, ByVal attackdate As Date)

        MDBInsertIP(ipaddress, plugin, attackdate)


    End Sub

    Public Function CheckIP(ByVal IPAddress As String, ByVal TimeThreshold As Integer) As Long

        Return MDBCheckIP(IPAddress, TimeThreshold)


    End Function

    Public Sub CheckDB()

        MDBTestConnection()

    End Sub

    Public Sub FillTable(ByVal Table As DataTable, ByVal SelectSQL As String)

        MDBFillTable(Table, SelectSQL)

    End Sub
End Class
