<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCheckAzureFunction
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCheckAzureFunction))
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.tboEmail = New System.Windows.Forms.TextBox()
        Me.btnCheck = New System.Windows.Forms.Button()
        Me.gboResult = New System.Windows.Forms.GroupBox()
        Me.tboMessage = New System.Windows.Forms.TextBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.tboVersion = New System.Windows.Forms.TextBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.tboCity = New System.Windows.Forms.TextBox()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.tboCustomerName = New System.Windows.Forms.TextBox()
        Me.lblCustomerName = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gboResult.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblEmail
        '
        resources.ApplyResources(Me.lblEmail, "lblEmail")
        Me.lblEmail.Name = "lblEmail"
        '
        'tboEmail
        '
        resources.ApplyResources(Me.tboEmail, "tboEmail")
        Me.tboEmail.Name = "tboEmail"
        '
        'btnCheck
        '
        resources.ApplyResources(Me.btnCheck, "btnCheck")
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.UseVisualStyleBackColor = True
        '
        'gboResult
        '
        resources.ApplyResources(Me.gboResult, "gboResult")
        Me.gboResult.Controls.Add(Me.tboMessage)
        Me.gboResult.Controls.Add(Me.lblMessage)
        Me.gboResult.Controls.Add(Me.tboVersion)
        Me.gboResult.Controls.Add(Me.lblVersion)
        Me.gboResult.Controls.Add(Me.tboCity)
        Me.gboResult.Controls.Add(Me.lblCity)
        Me.gboResult.Controls.Add(Me.tboCustomerName)
        Me.gboResult.Controls.Add(Me.lblCustomerName)
        Me.gboResult.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboResult.Name = "gboResult"
        Me.gboResult.TabStop = False
        '
        'tboMessage
        '
        resources.ApplyResources(Me.tboMessage, "tboMessage")
        Me.tboMessage.BackColor = System.Drawing.Color.AliceBlue
        Me.tboMessage.Name = "tboMessage"
        Me.tboMessage.ReadOnly = True
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMessage.Name = "lblMessage"
        '
        'tboVersion
        '
        resources.ApplyResources(Me.tboVersion, "tboVersion")
        Me.tboVersion.BackColor = System.Drawing.Color.AliceBlue
        Me.tboVersion.Name = "tboVersion"
        Me.tboVersion.ReadOnly = True
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Name = "lblVersion"
        '
        'tboCity
        '
        resources.ApplyResources(Me.tboCity, "tboCity")
        Me.tboCity.BackColor = System.Drawing.Color.AliceBlue
        Me.tboCity.Name = "tboCity"
        Me.tboCity.ReadOnly = True
        '
        'lblCity
        '
        resources.ApplyResources(Me.lblCity, "lblCity")
        Me.lblCity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCity.Name = "lblCity"
        '
        'tboCustomerName
        '
        resources.ApplyResources(Me.tboCustomerName, "tboCustomerName")
        Me.tboCustomerName.BackColor = System.Drawing.Color.AliceBlue
        Me.tboCustomerName.Name = "tboCustomerName"
        Me.tboCustomerName.ReadOnly = True
        '
        'lblCustomerName
        '
        resources.ApplyResources(Me.lblCustomerName, "lblCustomerName")
        Me.lblCustomerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCustomerName.Name = "lblCustomerName"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmCheckAzureFunction
        '
        Me.AcceptButton = Me.btnCheck
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gboResult)
        Me.Controls.Add(Me.btnCheck)
        Me.Controls.Add(Me.tboEmail)
        Me.Controls.Add(Me.lblEmail)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCheckAzureFunction"
        Me.gboResult.ResumeLayout(False)
        Me.gboResult.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents tboEmail As System.Windows.Forms.TextBox
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents gboResult As System.Windows.Forms.GroupBox
    Friend WithEvents tboMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents tboVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents tboCity As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents tboCustomerName As System.Windows.Forms.TextBox
    Friend WithEvents lblCustomerName As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
