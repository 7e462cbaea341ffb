<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.AttacksPage = New System.Windows.Forms.TabPage()
        Me.AttacksGrid = New System.Windows.Forms.DataGridView()
        Me.AttacksDS = New WinFail2BanGUI.AttacksDS()
        Me.BlackListPage = New System.Windows.Forms.TabPage()
        Me.BlackListGrid = New System.Windows.Forms.DataGridView()
        Me.Winfail2banDataSet = New WinFail2BanGUI.winfail2banDataSet()
        Me.WhiteListPage = New System.Windows.Forms.TabPage()
        Me.WhiteListGrid = New System.Windows.Forms.DataGridView()
        Me.WhiteList = New WinFail2BanGUI.WhiteList()
        Me.Tabs.SuspendLayout()
        Me.AttacksPage.SuspendLayout()
        CType(Me.AttacksGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttacksDS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BlackListPage.SuspendLayout()
        CType(Me.BlackListGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Winfail2banDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WhiteListPage.SuspendLayout()
        CType(Me.WhiteListGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WhiteList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.AttacksPage)
        Me.Tabs.Controls.Add(Me.BlackListPage)
        Me.Tabs.Controls.Add(Me.WhiteListPage)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.TabIndex = 0
        '
        'AttacksPage
        '
        Me.AttacksPage.Controls.Add(Me.AttacksGrid)
        Me.AttacksPage.Name = "AttacksPage"
        Me.AttacksPage.TabIndex = 0
        Me.AttacksPage.Text = "Attacks"
        '
        'AttacksGrid
        '
        Me.AttacksGrid.AllowUserToAddRows = False
        Me.AttacksGrid.AllowUserToDeleteRows = False
        Me.AttacksGrid.DataMember = "Attacks"
        Me.AttacksGrid.DataSource = Me.AttacksDS
        Me.AttacksGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttacksGrid.Name = "AttacksGrid"
        Me.AttacksGrid.ReadOnly = True
        Me.AttacksGrid.TabIndex = 0
        '
        'AttacksDS
        '
        Me.AttacksDS.DataSetName = "AttacksDS"
        '
        'BlackListPage
        '
        Me.BlackListPage.Controls.Add(Me.BlackListGrid)
        Me.BlackListPage.Name = "BlackListPage"
        Me.BlackListPage.TabIndex = 1
        Me.BlackListPage.Text = "Black list"
        '
        'BlackListGrid
        '
        Me.BlackListGrid.AllowUserToAddRows = False
        Me.BlackListGrid.AllowUserToDeleteRows = False
        Me.BlackListGrid.DataMember = "BlackList"
        Me.BlackListGrid.DataSource = Me.Winfail2banDataSet
        Me.BlackListGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlackListGrid.Name = "BlackListGrid"
        Me.BlackListGrid.ReadOnly = True
        Me.BlackListGrid.TabIndex = 0
        '
        'Winfail2banDataSet
        '
        Me.Winfail2banDataSet.DataSetName = "winfail2banDataSet"
        '
        'WhiteListPage
        '
        Me.WhiteListPage.Controls.Add(Me.WhiteListGrid)
        Me.WhiteListPage.Name = "WhiteListPage"
        Me.WhiteListPage.TabIndex = 2
        Me.WhiteListPage.Text = "White list"
        '
        'WhiteListGrid
        '
        Me.WhiteListGrid.AllowUserToAddRows = False
        Me.WhiteListGrid.AllowUserToDeleteRows = False
        Me.WhiteListGrid.DataMember = "WhiteList"
        Me.WhiteListGrid.DataSource = Me.WhiteList
        Me.WhiteListGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WhiteListGrid.Name = "WhiteListGrid"
        Me.WhiteListGrid.ReadOnly = True
        Me.WhiteListGrid.TabIndex = 0
        '
        'WhiteList
        '
        Me.WhiteList.DataSetName = "WhiteList"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 400)
        Me.Controls.Add(Me.Tabs)
        Me.Name = "MainForm"
        Me.Text = "WinFail2Ban"
        Me.Tabs.ResumeLayout(False)
        Me.AttacksPage.ResumeLayout(False)
        CType(Me.AttacksGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttacksDS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BlackListPage.ResumeLayout(False)
        CType(Me.BlackListGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Winfail2banDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WhiteListPage.ResumeLayout(False)
        CType(Me.WhiteListGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WhiteList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents AttacksPage As System.Windows.Forms.TabPage
    Friend WithEvents AttacksGrid As System.Windows.Forms.DataGridView
    Friend WithEvents AttacksDS As WinFail2BanGUI.AttacksDS
    Friend WithEvents BlackListPage As System.Windows.Forms.TabPage
    Friend WithEvents BlackListGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Winfail2banDataSet As WinFail2BanGUI.winfail2banDataSet
    Friend WithEvents WhiteListPage As System.Windows.Forms.TabPage
    Friend WithEvents WhiteListGrid As System.Windows.Forms.DataGridView
    Friend WithEvents WhiteList As WinFail2BanGUI.WhiteList
End Class
