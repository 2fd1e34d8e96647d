<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOptionsPdfFile
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionsPdfFile))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gboPdfOptions = New System.Windows.Forms.GroupBox()
        Me.chkTxtAsBitmap = New System.Windows.Forms.CheckBox()
        Me.chkPdfA = New System.Windows.Forms.CheckBox()
        Me.gboNonPrintableInformations = New System.Windows.Forms.GroupBox()
        Me.chkDocumentStructureTags = New System.Windows.Forms.CheckBox()
        Me.chkDocumentProperties = New System.Windows.Forms.CheckBox()
        Me.gboPdfOptions.SuspendLayout()
        Me.gboNonPrintableInformations.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'gboPdfOptions
        '
        resources.ApplyResources(Me.gboPdfOptions, "gboPdfOptions")
        Me.gboPdfOptions.Controls.Add(Me.chkTxtAsBitmap)
        Me.gboPdfOptions.Controls.Add(Me.chkPdfA)
        Me.gboPdfOptions.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboPdfOptions.Name = "gboPdfOptions"
        Me.gboPdfOptions.TabStop = False
        '
        'chkTxtAsBitmap
        '
        resources.ApplyResources(Me.chkTxtAsBitmap, "chkTxtAsBitmap")
        Me.chkTxtAsBitmap.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTxtAsBitmap.Name = "chkTxtAsBitmap"
        Me.chkTxtAsBitmap.UseVisualStyleBackColor = True
        '
        'chkPdfA
        '
        resources.ApplyResources(Me.chkPdfA, "chkPdfA")
        Me.chkPdfA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPdfA.Name = "chkPdfA"
        Me.chkPdfA.UseVisualStyleBackColor = True
        '
        'gboNonPrintableInformations
        '
        resources.ApplyResources(Me.gboNonPrintableInformations, "gboNonPrintableInformations")
        Me.gboNonPrintableInformations.Controls.Add(Me.chkDocumentStructureTags)
        Me.gboNonPrintableInformations.Controls.Add(Me.chkDocumentProperties)
        Me.gboNonPrintableInformations.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboNonPrintableInformations.Name = "gboNonPrintableInformations"
        Me.gboNonPrintableInformations.TabStop = False
        '
        'chkDocumentStructureTags
        '
        resources.ApplyResources(Me.chkDocumentStructureTags, "chkDocumentStructureTags")
        Me.chkDocumentStructureTags.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocumentStructureTags.Name = "chkDocumentStructureTags"
        Me.chkDocumentStructureTags.UseVisualStyleBackColor = True
        '
        'chkDocumentProperties
        '
        resources.ApplyResources(Me.chkDocumentProperties, "chkDocumentProperties")
        Me.chkDocumentProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocumentProperties.Name = "chkDocumentProperties"
        Me.chkDocumentProperties.UseVisualStyleBackColor = True
        '
        'frmOptionsPdfFile
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.gboNonPrintableInformations)
        Me.Controls.Add(Me.gboPdfOptions)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptionsPdfFile"
        Me.gboPdfOptions.ResumeLayout(False)
        Me.gboPdfOptions.PerformLayout()
        Me.gboNonPrintableInformations.ResumeLayout(False)
        Me.gboNonPrintableInformations.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents gboPdfOptions As GroupBox
    Friend WithEvents chkTxtAsBitmap As CheckBox
    Friend WithEvents chkPdfA As CheckBox
    Friend WithEvents gboNonPrintableInformations As GroupBox
    Friend WithEvents chkDocumentStructureTags As CheckBox
    Friend WithEvents chkDocumentProperties As CheckBox
End Class
