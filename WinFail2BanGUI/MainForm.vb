Public Class MainForm

    ''' <summary>
    ''' Checks the database (offering to create a missing one), then fills the three lists from it.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim db As New DataLayer.DBClass

        db.CheckDB()
        db.FillTable(AttacksDS.Attacks, "SELECT Attacks.IPAddress, Attacks.AttackDate, Plugins.PluginName FROM Attacks LEFT JOIN Plugins ON Attacks.Plugin = Plugins.PluginID")
        db.FillTable(Winfail2banDataSet.BlackList, "SELECT * FROM BlackList")
        db.FillTable(WhiteList._WhiteList, "SELECT * FROM WhiteList")

    End Sub
End Class
