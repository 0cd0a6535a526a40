Namespace Finestre
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents msStrumentiOpzioni As ToolStripMenuItem
    Friend WithEvents msStrumentiOpzioniDebug As ToolStripMenuItem
    Friend WithEvents msStrumentiSep1 As ToolStripSeparator
    Friend WithEvents msStrumentiAvvio As ToolStripMenuItem
    Friend WithEvents msStrumentiUltimoProgetto As ToolStripMenuItem
    Friend WithEvents msStrumentiExitWithNoClient As ToolStripMenuItem
    Friend WithEvents msStrumentiSep2 As ToolStripSeparator
    Friend WithEvents msStrumentiRidotto As ToolStripMenuItem
    Friend WithEvents msStart As ToolStripMenuItem
    Friend WithEvents msStop As ToolStripMenuItem
    Friend WithEvents msAiuto As ToolStripMenuItem
    Friend WithEvents msAiutoGuida As ToolStripMenuItem
    Friend WithEvents msAiutoSep1 As ToolStripSeparator
    Friend WithEvents msAiutoRegistrazione As ToolStripMenuItem
    Friend WithEvents msAiutoAbout As ToolStripMenuItem
    Friend WithEvents ts As ToolStrip
    Friend WithEvents tsNuovo As ToolStripButton
    Friend WithEvents tsApri As ToolStripButton
    Friend WithEvents tsSalva As ToolStripButton
    Friend WithEvents tsSep1 As ToolStripSeparator
    Friend WithEvents tsConnessione As ToolStripButton
    Friend WithEvents tsVariabile As ToolStripButton
    Friend WithEvents tsSep2 As ToolStripSeparator
    Friend WithEvents tsTaglia As ToolStripButton
    Friend WithEvents tsCopia As ToolStripButton
    Friend WithEvents tsIncolla As ToolStripButton
    Friend WithEvents tsElimina As ToolStripButton
    Friend WithEvents tsProperty As ToolStripButton
    Friend WithEvents tsSep3 As ToolStripSeparator
    Friend WithEvents tsStart As ToolStripButton
    Friend WithEvents tsStop As ToolStripButton
    Friend WithEvents tsSep4 As ToolStripSeparator
    Friend WithEvents tsEsci As ToolStripButton
    Friend WithEvents tsHelp As ToolStripButton
    Friend WithEvents cmsTV As ContextMenuStrip
    Friend WithEvents cmTaglia As ToolStripMenuItem
    Friend WithEvents cmCopia As ToolStripMenuItem
    Friend WithEvents cmIncolla As ToolStripMenuItem
    Friend WithEvents cmElimina As ToolStripMenuItem
    Friend WithEvents cmProprietà As ToolStripMenuItem
    Friend WithEvents cmSep1 As ToolStripSeparator
    Friend WithEvents cmSep2 As ToolStripSeparator
    Friend WithEvents cmConnessione As ToolStripMenuItem
    Friend WithEvents cmVariabile As ToolStripMenuItem
    Friend WithEvents grdVariabili As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsVariabile As System.Windows.Forms.BindingSource
    Friend WithEvents msFileEsporta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CultureManager1 As Landador.Utils.CultureManager
    Friend WithEvents msStrumentiItaliano As ToolStripMenuItem
    Friend WithEvents msStrumentiInglese As ToolStripMenuItem
    Friend WithEvents pnlInfoDevice As System.Windows.Forms.Panel
    Friend WithEvents lblReadRequests As System.Windows.Forms.Label
End Class
End Namespace
