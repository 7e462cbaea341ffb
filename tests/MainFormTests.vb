''' <summary>
''' Seeds attacks through DBClass and the two lists directly, opens MainForm in a separate program
''' so its Load fills the grids, and compares each grid's rows, read back as strings, with what was
''' seeded.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub MainForm_ShowsAttacksBlackListAndWhiteList()
        CreateDatabase()
        ' Plugin numbers 1 and 3 must show as the names the Plugins join gives, RDP and FTP.
        RunAsNewProgram(AddressOf RecordTwoPlugins)
        Sql("INSERT INTO BlackList (IPAddress, Note, BannedDate) VALUES (?, ?, ?)", "192.0.2.7", "banned", Now)
        Sql("INSERT INTO WhiteList (IPAddress, Note, InsertDate) VALUES (?, ?, ?)", "192.0.2.8", "office", Now)

        Dim lists As String()() = CType(RunAsNewProgram(AddressOf OpenMainForm), String()())

        Assert.Equal({"192.0.2.6 RDP", "192.0.2.6 FTP"}, lists(0))
        Assert.Equal({"192.0.2.7 banned"}, lists(1))
        Assert.Equal({"192.0.2.8 office"}, lists(2))
    End Sub

    Private Shared Sub RecordTwoPlugins()
        Dim db As New DBClass
        db.InsertAttack("192.0.2.6", 1, Now)
        db.InsertAttack("192.0.2.6", 3, Now)
    End Sub

    Private Shared Sub OpenMainForm()
        Using form As New WinFail2BanGUI.MainForm
            form.Show()
            AppDomain.CurrentDomain.SetData("result", New String()() {
                Shown(form, "AttacksGrid", "IPAddress", "PluginName"),
                Shown(form, "BlackListGrid", "IPAddress", "Note"),
                Shown(form, "WhiteListGrid", "IPAddress", "Note")})
        End Using
    End Sub

    Private Shared Function Shown(ByVal form As Form, ByVal grid As String, ByVal ParamArray columns() As String) As String()
        ' Find searches nested controls too, and the first match is taken.
        Dim view As DataGridView = CType(form.Controls.Find(grid, True)(0), DataGridView)
        ' Each row becomes its named cells' values joined by a space.
        Return view.Rows.Cast(Of DataGridViewRow).Select(Function(row) String.Join(" ", columns.Select(Function(column) row.Cells(column).Value))).ToArray()
    End Function
End Class
