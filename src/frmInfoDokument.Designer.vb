<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInfoDokument
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInfoDokument))
        Me.lblDokumentname = New System.Windows.Forms.Label()
        Me.tboDokumentname = New System.Windows.Forms.TextBox()
        Me.tboDokumentvorlage = New System.Windows.Forms.TextBox()
        Me.lblDokumentvorlage = New System.Windows.Forms.Label()
        Me.gboSerienbrief = New System.Windows.Forms.GroupBox()
        Me.tboCountRecords = New System.Windows.Forms.TextBox()
        Me.lblCountRecords = New System.Windows.Forms.Label()
        Me.tboVerbindung = New System.Windows.Forms.TextBox()
        Me.lblVerbindung = New System.Windows.Forms.Label()
        Me.tboAnzahlFelder = New System.Windows.Forms.TextBox()
        Me.lblAnzahlFelder = New System.Windows.Forms.Label()
        Me.tboAbfrage = New System.Windows.Forms.TextBox()
        Me.lblAbfrage = New System.Windows.Forms.Label()
        Me.tboDatenquellentyp = New System.Windows.Forms.TextBox()
        Me.lblTyp = New System.Windows.Forms.Label()
        Me.tboDatenquelle = New System.Windows.Forms.TextBox()
        Me.lblDatenquelle = New System.Windows.Forms.Label()
        Me.gboDokument = New System.Windows.Forms.GroupBox()
        Me.tboCountPages = New System.Windows.Forms.TextBox()
        Me.lblCountPages = New System.Windows.Forms.Label()
        Me.tboCountSections = New System.Windows.Forms.TextBox()
        Me.lblCountSections = New System.Windows.Forms.Label()
        Me.tboDokumenttyp = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.gboAddIn = New System.Windows.Forms.GroupBox()
        Me.tboVersion = New System.Windows.Forms.TextBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.tboSpeicherort = New System.Windows.Forms.TextBox()
        Me.lblSpeicherort = New System.Windows.Forms.Label()
        Me.gboSerienbrief.SuspendLayout()
        Me.gboDokument.SuspendLayout()
        Me.gboAddIn.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDokumentname
        '
        resources.ApplyResources(Me.lblDokumentname, "lblDokumentname")
        Me.lblDokumentname.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDokumentname.Name = "lblDokumentname"
        '
        'tboDokumentname
        '
        resources.ApplyResources(Me.tboDokumentname, "tboDokumentname")
        Me.tboDokumentname.BackColor = System.Drawing.Color.AliceBlue
        Me.tboDokumentname.Name = "tboDokumentname"
        Me.tboDokumentname.ReadOnly = True
        '
        'tboDokumentvorlage
        '
        resources.ApplyResources(Me.tboDokumentvorlage, "tboDokumentvorlage")
        Me.tboDokumentvorlage.BackColor = System.Drawing.Color.AliceBlue
        Me.tboDokumentvorlage.Name = "tboDokumentvorlage"
        Me.tboDokumentvorlage.ReadOnly = True
        '
        'lblDokumentvorlage
        '
        resources.ApplyResources(Me.lblDokumentvorlage, "lblDokumentvorlage")
        Me.lblDokumentvorlage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDokumentvorlage.Name = "lblDokumentvorlage"
        '
        'gboSerienbrief
        '
        resources.ApplyResources(Me.gboSerienbrief, "gboSerienbrief")
        Me.gboSerienbrief.Controls.Add(Me.tboCountRecords)
        Me.gboSerienbrief.Controls.Add(Me.lblCountRecords)
        Me.gboSerienbrief.Controls.Add(Me.tboVerbindung)
        Me.gboSerienbrief.Controls.Add(Me.lblVerbindung)
        Me.gboSerienbrief.Controls.Add(Me.tboAnzahlFelder)
        Me.gboSerienbrief.Controls.Add(Me.lblAnzahlFelder)
        Me.gboSerienbrief.Controls.Add(Me.tboAbfrage)
        Me.gboSerienbrief.Controls.Add(Me.lblAbfrage)
        Me.gboSerienbrief.Controls.Add(Me.tboDatenquellentyp)
        Me.gboSerienbrief.Controls.Add(Me.lblTyp)
        Me.gboSerienbrief.Controls.Add(Me.tboDatenquelle)
        Me.gboSerienbrief.Controls.Add(Me.lblDatenquelle)
        Me.gboSerienbrief.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboSerienbrief.Name = "gboSerienbrief"
        Me.gboSerienbrief.TabStop = False
        '
        'tboCountRecords
        '
        resources.ApplyResources(Me.tboCountRecords, "tboCountRecords")
        Me.tboCountRecords.BackColor = System.Drawing.Color.AliceBlue
        Me.tboCountRecords.Name = "tboCountRecords"
        Me.tboCountRecords.ReadOnly = True
        '
        'lblCountRecords
        '
        resources.ApplyResources(Me.lblCountRecords, "lblCountRecords")
        Me.lblCountRecords.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCountRecords.Name = "lblCountRecords"
        '
        'tboVerbindung
        '
        resources.ApplyResources(Me.tboVerbindung, "tboVerbindung")
        Me.tboVerbindung.BackColor = System.Drawing.Color.AliceBlue
        Me.tboVerbindung.Name = "tboVerbindung"
        Me.tboVerbindung.ReadOnly = True
        '
        'lblVerbindung
        '
        resources.ApplyResources(Me.lblVerbindung, "lblVerbindung")
        Me.lblVerbindung.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVerbindung.Name = "lblVerbindung"
        '
        'tboAnzahlFelder
        '
        resources.ApplyResources(Me.tboAnzahlFelder, "tboAnzahlFelder")
        Me.tboAnzahlFelder.BackColor = System.Drawing.Color.AliceBlue
        Me.tboAnzahlFelder.Name = "tboAnzahlFelder"
        Me.tboAnzahlFelder.ReadOnly = True
        '
        'lblAnzahlFelder
        '
        resources.ApplyResources(Me.lblAnzahlFelder, "lblAnzahlFelder")
        Me.lblAnzahlFelder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAnzahlFelder.Name = "lblAnzahlFelder"
        '
        'tboAbfrage
        '
        resources.ApplyResources(Me.tboAbfrage, "tboAbfrage")
        Me.tboAbfrage.BackColor = System.Drawing.Color.AliceBlue
        Me.tboAbfrage.Name = "tboAbfrage"
        Me.tboAbfrage.ReadOnly = True
        '
        'lblAbfrage
        '
        resources.ApplyResources(Me.lblAbfrage, "lblAbfrage")
        Me.lblAbfrage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAbfrage.Name = "lblAbfrage"
        '
        'tboDatenquellentyp
        '
        resources.ApplyResources(Me.tboDatenquellentyp, "tboDatenquellentyp")
        Me.tboDatenquellentyp.BackColor = System.Drawing.Color.AliceBlue
        Me.tboDatenquellentyp.Name = "tboDatenquellentyp"
        Me.tboDatenquellentyp.ReadOnly = True
        '
        'lblTyp
        '
        resources.ApplyResources(Me.lblTyp, "lblTyp")
        Me.lblTyp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTyp.Name = "lblTyp"
        '
        'tboDatenquelle
        '
        resources.ApplyResources(Me.tboDatenquelle, "tboDatenquelle")
        Me.tboDatenquelle.BackColor = System.Drawing.Color.AliceBlue
        Me.tboDatenquelle.Name = "tboDatenquelle"
        Me.tboDatenquelle.ReadOnly = True
        '
        'lblDatenquelle
        '
        resources.ApplyResources(Me.lblDatenquelle, "lblDatenquelle")
        Me.lblDatenquelle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatenquelle.Name = "lblDatenquelle"
        '
        'gboDokument
        '
        resources.ApplyResources(Me.gboDokument, "gboDokument")
        Me.gboDokument.Controls.Add(Me.tboCountPages)
        Me.gboDokument.Controls.Add(Me.lblCountPages)
        Me.gboDokument.Controls.Add(Me.tboCountSections)
        Me.gboDokument.Controls.Add(Me.lblCountSections)
        Me.gboDokument.Controls.Add(Me.tboDokumenttyp)
        Me.gboDokument.Controls.Add(Me.Label1)
        Me.gboDokument.Controls.Add(Me.tboDokumentname)
        Me.gboDokument.Controls.Add(Me.lblDokumentname)
        Me.gboDokument.Controls.Add(Me.tboDokumentvorlage)
        Me.gboDokument.Controls.Add(Me.lblDokumentvorlage)
        Me.gboDokument.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboDokument.Name = "gboDokument"
        Me.gboDokument.TabStop = False
        '
        'tboCountPages
        '
        resources.ApplyResources(Me.tboCountPages, "tboCountPages")
        Me.tboCountPages.BackColor = System.Drawing.Color.AliceBlue
        Me.tboCountPages.Name = "tboCountPages"
        Me.tboCountPages.ReadOnly = True
        '
        'lblCountPages
        '
        resources.ApplyResources(Me.lblCountPages, "lblCountPages")
        Me.lblCountPages.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCountPages.Name = "lblCountPages"
        '
        'tboCountSections
        '
        resources.ApplyResources(Me.tboCountSections, "tboCountSections")
        Me.tboCountSections.BackColor = System.Drawing.Color.AliceBlue
        Me.tboCountSections.Name = "tboCountSections"
        Me.tboCountSections.ReadOnly = True
        '
        'lblCountSections
        '
        resources.ApplyResources(Me.lblCountSections, "lblCountSections")
        Me.lblCountSections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCountSections.Name = "lblCountSections"
        '
        'tboDokumenttyp
        '
        resources.ApplyResources(Me.tboDokumenttyp, "tboDokumenttyp")
        Me.tboDokumenttyp.BackColor = System.Drawing.Color.AliceBlue
        Me.tboDokumenttyp.Name = "tboDokumenttyp"
        Me.tboDokumenttyp.ReadOnly = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'gboAddIn
        '
        resources.ApplyResources(Me.gboAddIn, "gboAddIn")
        Me.gboAddIn.Controls.Add(Me.tboVersion)
        Me.gboAddIn.Controls.Add(Me.lblVersion)
        Me.gboAddIn.Controls.Add(Me.tboSpeicherort)
        Me.gboAddIn.Controls.Add(Me.lblSpeicherort)
        Me.gboAddIn.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboAddIn.Name = "gboAddIn"
        Me.gboAddIn.TabStop = False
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
        'tboSpeicherort
        '
        resources.ApplyResources(Me.tboSpeicherort, "tboSpeicherort")
        Me.tboSpeicherort.BackColor = System.Drawing.Color.AliceBlue
        Me.tboSpeicherort.Name = "tboSpeicherort"
        Me.tboSpeicherort.ReadOnly = True
        '
        'lblSpeicherort
        '
        resources.ApplyResources(Me.lblSpeicherort, "lblSpeicherort")
        Me.lblSpeicherort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpeicherort.Name = "lblSpeicherort"
        '
        'frmInfoDokument
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.gboAddIn)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gboDokument)
        Me.Controls.Add(Me.gboSerienbrief)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInfoDokument"
        Me.gboSerienbrief.ResumeLayout(False)
        Me.gboSerienbrief.PerformLayout()
        Me.gboDokument.ResumeLayout(False)
        Me.gboDokument.PerformLayout()
        Me.gboAddIn.ResumeLayout(False)
        Me.gboAddIn.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblDokumentname As Label
    Friend WithEvents tboDokumentname As TextBox
    Friend WithEvents tboDokumentvorlage As TextBox
    Friend WithEvents lblDokumentvorlage As Label
    Friend WithEvents gboSerienbrief As GroupBox
    Friend WithEvents tboDatenquelle As TextBox
    Friend WithEvents lblDatenquelle As Label
    Friend WithEvents tboAnzahlFelder As TextBox
    Friend WithEvents lblAnzahlFelder As Label
    Friend WithEvents tboAbfrage As TextBox
    Friend WithEvents lblAbfrage As Label
    Friend WithEvents tboDatenquellentyp As TextBox
    Friend WithEvents lblTyp As Label
    Friend WithEvents gboDokument As GroupBox
    Friend WithEvents tboDokumenttyp As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents tboVerbindung As TextBox
    Friend WithEvents lblVerbindung As Label
    Friend WithEvents tboCountRecords As TextBox
    Friend WithEvents lblCountRecords As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents gboAddIn As GroupBox
    Friend WithEvents tboVersion As TextBox
    Friend WithEvents lblVersion As Label
    Friend WithEvents tboSpeicherort As TextBox
    Friend WithEvents lblSpeicherort As Label
    Friend WithEvents tboCountPages As TextBox
    Friend WithEvents lblCountPages As Label
    Friend WithEvents tboCountSections As TextBox
    Friend WithEvents lblCountSections As Label
End Class
