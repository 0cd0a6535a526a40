Namespace Finestre
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblReadRequestsLbl As System.Windows.Forms.Label
    Friend WithEvents lblWriteErrors As System.Windows.Forms.Label
    Friend WithEvents lblWriteErrorsLbl As System.Windows.Forms.Label
    Friend WithEvents lblWriteRequests As System.Windows.Forms.Label
    Friend WithEvents lblWriteRequestsLbl As System.Windows.Forms.Label
    Friend WithEvents lblReadErrors As System.Windows.Forms.Label
    Friend WithEvents lblReadErrorsLbl As System.Windows.Forms.Label
    Friend WithEvents tpConnessioni As System.Windows.Forms.TabPage
    Friend WithEvents grdConnessioni As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsConnessione As System.Windows.Forms.BindingSource
    Friend WithEvents msStrumentiSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msStrumentiSimulation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msFileImportaS7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNI As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmNiVisualizza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNiNascondi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmNiSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmNiEsci As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ss As System.Windows.Forms.StatusStrip
    Friend WithEvents slSimulation As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents slOra As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MyImageList1 As Landador.Controlli.IconImageList

End Class
End Namespace
