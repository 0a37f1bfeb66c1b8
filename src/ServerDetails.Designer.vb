<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerDetails
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblUserType = New System.Windows.Forms.Label()
        Me.txtUserType = New System.Windows.Forms.TextBox()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.txtInterval = New System.Windows.Forms.NumericUpDown()
        Me.btnSave = New System.Windows.Forms.Button()
        CType(Me.txtInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.lblServer.Location = New System.Drawing.Point(12, 15)
        Me.lblServer.Size = New System.Drawing.Size(110, 20)
        Me.lblServer.Text = "Server"
        Me.txtServer.Location = New System.Drawing.Point(130, 12)
        Me.txtServer.Size = New System.Drawing.Size(220, 20)
        Me.lblDatabase.Location = New System.Drawing.Point(12, 41)
        Me.lblDatabase.Size = New System.Drawing.Size(110, 20)
        Me.lblDatabase.Text = "Database"
        Me.txtDatabase.Location = New System.Drawing.Point(130, 38)
        Me.txtDatabase.Size = New System.Drawing.Size(220, 20)
        Me.lblUser.Location = New System.Drawing.Point(12, 67)
        Me.lblUser.Size = New System.Drawing.Size(110, 20)
        Me.lblUser.Text = "User"
        Me.txtUser.Location = New System.Drawing.Point(130, 64)
        Me.txtUser.Size = New System.Drawing.Size(220, 20)
        Me.lblPassword.Location = New System.Drawing.Point(12, 93)
        Me.lblPassword.Size = New System.Drawing.Size(110, 20)
        Me.lblPassword.Text = "Password"
        Me.txtPassword.Location = New System.Drawing.Point(130, 90)
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(220, 20)
        Me.lblUserType.Location = New System.Drawing.Point(12, 119)
        Me.lblUserType.Size = New System.Drawing.Size(110, 20)
        Me.lblUserType.Text = "User Type"
        Me.txtUserType.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUserType.Location = New System.Drawing.Point(130, 116)
        Me.txtUserType.Size = New System.Drawing.Size(220, 20)
        Me.lblInterval.Location = New System.Drawing.Point(12, 145)
        Me.lblInterval.Size = New System.Drawing.Size(110, 20)
        Me.lblInterval.Text = "Interval (Minutes)"
        Me.txtInterval.Location = New System.Drawing.Point(130, 142)
        Me.txtInterval.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.txtInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtInterval.Size = New System.Drawing.Size(80, 20)
        Me.txtInterval.Value = New Decimal(New Integer() {5, 0, 0, 0})
        Me.btnSave.Location = New System.Drawing.Point(275, 175)
        Me.btnSave.Size = New System.Drawing.Size(75, 25)
        Me.btnSave.Text = "Save"
        Me.AcceptButton = Me.btnSave
        Me.ClientSize = New System.Drawing.Size(364, 212)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblServer, Me.txtServer, Me.lblDatabase, Me.txtDatabase, Me.lblUser, Me.txtUser, Me.lblPassword, Me.txtPassword, Me.lblUserType, Me.txtUserType, Me.lblInterval, Me.txtInterval, Me.btnSave})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Server Details"
        CType(Me.txtInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUserType As System.Windows.Forms.Label
    Friend WithEvents txtUserType As System.Windows.Forms.TextBox
    Friend WithEvents lblInterval As System.Windows.Forms.Label
    Friend WithEvents txtInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnSave As System.Windows.Forms.Button
End Class
