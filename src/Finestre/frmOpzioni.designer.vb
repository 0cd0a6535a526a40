Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpzioni
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents chkUpdateValueOnlyOnChange As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateValueAfterWrite As System.Windows.Forms.CheckBox
    Friend WithEvents chkRereadAfterWrite As System.Windows.Forms.CheckBox
    Friend WithEvents gbOpzioniOPC As Landador.Controlli.GroupBoxEx
    Friend WithEvents gbOpzioniS7 As Landador.Controlli.GroupBoxEx
    Friend WithEvents cmbFormatoTIME As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblFormatoTIME As System.Windows.Forms.Label
    Friend WithEvents chkCloseWithClientConnected As System.Windows.Forms.CheckBox
    Friend WithEvents TT As System.Windows.Forms.ToolTip

    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents gbOpzioniVisualizzazione As Landador.Controlli.GroupBoxEx
    Friend WithEvents cmbDateTimeFormatIndex As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblDateTimeFormatIndex As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpzioni))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbOpzioniVisualizzazione = New Landador.Controlli.GroupBoxEx()
        Me.cmbDateTimeFormatIndex = New Landador.Controlli.ComboBoxEx2()
        Me.lblDateTimeFormatIndex = New System.Windows.Forms.Label()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.gbOpzioniS7 = New Landador.Controlli.GroupBoxEx()
        Me.cmbFormatoTIME = New Landador.Controlli.ComboBoxEx2()
        Me.lblFormatoTIME = New System.Windows.Forms.Label()
        Me.gbOpzioniOPC = New Landador.Controlli.GroupBoxEx()
        Me.chkCloseWithClientConnected = New System.Windows.Forms.CheckBox()
        Me.chkRereadAfterWrite = New System.Windows.Forms.CheckBox()
        Me.chkUpdateValueAfterWrite = New System.Windows.Forms.CheckBox()
        Me.chkUpdateValueOnlyOnChange = New System.Windows.Forms.CheckBox()
        Me.gbOpzioniVisualizzazione.SuspendLayout()
        Me.gbOpzioniS7.SuspendLayout()
        Me.gbOpzioniOPC.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbOpzioniVisualizzazione
        '
        resources.ApplyResources(Me.gbOpzioniVisualizzazione, "gbOpzioniVisualizzazione")
        Me.gbOpzioniVisualizzazione.Controls.Add(Me.cmbDateTimeFormatIndex)
        Me.gbOpzioniVisualizzazione.Controls.Add(Me.lblDateTimeFormatIndex)
        Me.gbOpzioniVisualizzazione.Name = "gbOpzioniVisualizzazione"
        Me.gbOpzioniVisualizzazione.TabStop = False
        '
        'cmbDateTimeFormatIndex
        '
        Me.cmbDateTimeFormatIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDateTimeFormatIndex, "cmbDateTimeFormatIndex")
        Me.cmbDateTimeFormatIndex.FormattingEnabled = True
        Me.cmbDateTimeFormatIndex.Name = "cmbDateTimeFormatIndex"
        '
        'lblDateTimeFormatIndex
        '
        resources.ApplyResources(Me.lblDateTimeFormatIndex, "lblDateTimeFormatIndex")
        Me.lblDateTimeFormatIndex.Name = "lblDateTimeFormatIndex"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'gbOpzioniS7
        '
        resources.ApplyResources(Me.gbOpzioniS7, "gbOpzioniS7")
        Me.gbOpzioniS7.Controls.Add(Me.cmbFormatoTIME)
        Me.gbOpzioniS7.Controls.Add(Me.lblFormatoTIME)
        Me.gbOpzioniS7.Name = "gbOpzioniS7"
        Me.gbOpzioniS7.TabStop = False
        '
        'cmbFormatoTIME
        '
        Me.cmbFormatoTIME.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbFormatoTIME, "cmbFormatoTIME")
        Me.cmbFormatoTIME.FormattingEnabled = True
        Me.cmbFormatoTIME.Name = "cmbFormatoTIME"
        '
        'lblFormatoTIME
        '
        resources.ApplyResources(Me.lblFormatoTIME, "lblFormatoTIME")
        Me.lblFormatoTIME.Name = "lblFormatoTIME"
        '
        'gbOpzioniOPC
        '
        resources.ApplyResources(Me.gbOpzioniOPC, "gbOpzioniOPC")
        Me.gbOpzioniOPC.Controls.Add(Me.chkCloseWithClientConnected)
        Me.gbOpzioniOPC.Controls.Add(Me.chkRereadAfterWrite)
        Me.gbOpzioniOPC.Controls.Add(Me.chkUpdateValueAfterWrite)
        Me.gbOpzioniOPC.Controls.Add(Me.chkUpdateValueOnlyOnChange)
        Me.gbOpzioniOPC.Name = "gbOpzioniOPC"
        Me.gbOpzioniOPC.TabStop = False
        '
        'chkCloseWithClientConnected
        '
        resources.ApplyResources(Me.chkCloseWithClientConnected, "chkCloseWithClientConnected")
        Me.chkCloseWithClientConnected.Name = "chkCloseWithClientConnected"
        Me.chkCloseWithClientConnected.UseVisualStyleBackColor = True
        '
        'chkRereadAfterWrite
        '
        resources.ApplyResources(Me.chkRereadAfterWrite, "chkRereadAfterWrite")
        Me.chkRereadAfterWrite.Name = "chkRereadAfterWrite"
        Me.chkRereadAfterWrite.UseVisualStyleBackColor = True
        '
        'chkUpdateValueAfterWrite
        '
        resources.ApplyResources(Me.chkUpdateValueAfterWrite, "chkUpdateValueAfterWrite")
        Me.chkUpdateValueAfterWrite.Name = "chkUpdateValueAfterWrite"
        Me.chkUpdateValueAfterWrite.UseVisualStyleBackColor = True
        '
        'chkUpdateValueOnlyOnChange
        '
        resources.ApplyResources(Me.chkUpdateValueOnlyOnChange, "chkUpdateValueOnlyOnChange")
        Me.chkUpdateValueOnlyOnChange.Name = "chkUpdateValueOnlyOnChange"
        Me.chkUpdateValueOnlyOnChange.UseVisualStyleBackColor = True
        '
        'frmOpzioni
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbOpzioniVisualizzazione)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.gbOpzioniS7)
        Me.Controls.Add(Me.gbOpzioniOPC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOpzioni"
        Me.ShowInTaskbar = False
        Me.Tag = "Opzioni.htm"
        Me.gbOpzioniVisualizzazione.ResumeLayout(False)
        Me.gbOpzioniS7.ResumeLayout(False)
        Me.gbOpzioniOPC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
