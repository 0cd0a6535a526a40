Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportS7
Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    '  Può essere modificata in Progettazione Windows Form.
    ' Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImportS7))
        Me.fg = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsVariables = New System.Windows.Forms.BindingSource(Me.components)
        Me.pnlDown = New System.Windows.Forms.Panel()
        Me.lblUso = New System.Windows.Forms.Label()
        Me.btnImportAllNotPresent = New Landador.Controlli.ButtonEx2()
        Me.btnImportaAll = New Landador.Controlli.ButtonEx2()
        Me.lblVariabiliPresenti = New System.Windows.Forms.Label()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.btnAnnulla = New Landador.Controlli.ButtonEx2()
        Me.btnImporta = New Landador.Controlli.ButtonEx2()
        Me.pnlUP = New System.Windows.Forms.Panel()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDown.SuspendLayout()
        Me.pnlUP.SuspendLayout()
        Me.SuspendLayout()
        '
        'fg
        '
        Me.fg.AllowEditing = False
        resources.ApplyResources(Me.fg, "fg")
        Me.fg.AutoGenerateColumns = False
        Me.fg.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fg.DataSource = Me.bsVariables
        Me.fg.ExtendLastCol = True
        Me.fg.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.fg.Name = "fg"
        Me.fg.Rows.Count = 1
        Me.fg.Rows.DefaultSize = 18
        Me.fg.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsVariables
        '
        Me.bsVariables.DataSource = GetType(Landador.S7Project.DataSet.VariablesDS.VariablesDataTable)
        '
        'pnlDown
        '
        Me.pnlDown.Controls.Add(Me.lblUso)
        Me.pnlDown.Controls.Add(Me.btnImportAllNotPresent)
        Me.pnlDown.Controls.Add(Me.btnImportaAll)
        Me.pnlDown.Controls.Add(Me.lblVariabiliPresenti)
        Me.pnlDown.Controls.Add(Me.lblColor)
        Me.pnlDown.Controls.Add(Me.btnAnnulla)
        Me.pnlDown.Controls.Add(Me.btnImporta)
        resources.ApplyResources(Me.pnlDown, "pnlDown")
        Me.pnlDown.Name = "pnlDown"
        '
        'lblUso
        '
        resources.ApplyResources(Me.lblUso, "lblUso")
        Me.lblUso.Name = "lblUso"
        '
        'btnImportAllNotPresent
        '
        resources.ApplyResources(Me.btnImportAllNotPresent, "btnImportAllNotPresent")
        Me.btnImportAllNotPresent.Name = "btnImportAllNotPresent"
        Me.btnImportAllNotPresent.UseVisualStyleBackColor = True
        '
        'btnImportaAll
        '
        resources.ApplyResources(Me.btnImportaAll, "btnImportaAll")
        Me.btnImportaAll.Name = "btnImportaAll"
        Me.btnImportaAll.UseVisualStyleBackColor = True
        '
        'lblVariabiliPresenti
        '
        resources.ApplyResources(Me.lblVariabiliPresenti, "lblVariabiliPresenti")
        Me.lblVariabiliPresenti.Name = "lblVariabiliPresenti"
        '
        'lblColor
        '
        Me.lblColor.BackColor = System.Drawing.Color.PaleGreen
        Me.lblColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblColor, "lblColor")
        Me.lblColor.Name = "lblColor"
        '
        'btnAnnulla
        '
        resources.ApplyResources(Me.btnAnnulla, "btnAnnulla")
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'btnImporta
        '
        resources.ApplyResources(Me.btnImporta, "btnImporta")
        Me.btnImporta.Name = "btnImporta"
        Me.btnImporta.UseVisualStyleBackColor = True
        '
        'pnlUP
        '
        Me.pnlUP.Controls.Add(Me.fg)
        resources.ApplyResources(Me.pnlUP, "pnlUP")
        Me.pnlUP.Name = "pnlUP"
        '
        'frmImportS7
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAnnulla
        Me.Controls.Add(Me.pnlUP)
        Me.Controls.Add(Me.pnlDown)
        Me.MinimizeBox = False
        Me.Name = "frmImportS7"
        Me.ShowInTaskbar = False
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDown.ResumeLayout(False)
        Me.pnlUP.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fg As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsVariables As System.Windows.Forms.BindingSource
    Friend WithEvents pnlDown As System.Windows.Forms.Panel
    Friend WithEvents btnAnnulla As Landador.Controlli.ButtonEx2
    Friend WithEvents btnImporta As Landador.Controlli.ButtonEx2
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblVariabiliPresenti As System.Windows.Forms.Label
    Friend WithEvents btnImportAllNotPresent As Landador.Controlli.ButtonEx2
    Friend WithEvents btnImportaAll As Landador.Controlli.ButtonEx2
    Friend WithEvents lblUso As System.Windows.Forms.Label
    Friend WithEvents pnlUP As System.Windows.Forms.Panel
End Class
End Namespace
