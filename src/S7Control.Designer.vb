<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S7Control
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                mConnessione = Nothing
                bsVariabile.DataSource = Nothing
                For Each n As Finestre.NodoConnessione In TV.Nodes
                    n.Dispose()
                Next
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione componenti
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione componenti
    'Può essere modificata in Progettazione componenti.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S7Control))
        Me.TV = New Controlli.TreeViewEx()
        Me.MyImageList1 = New Controlli.IconImageList()
        Me.VSplitter = New System.Windows.Forms.Splitter()
        Me.grd = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.bsVariabile = New System.Windows.Forms.BindingSource(Me.components)
        Me.pnlSX = New System.Windows.Forms.Panel()
        Me.pnlDX = New System.Windows.Forms.Panel()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsVariabile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSX.SuspendLayout()
        Me.pnlDX.SuspendLayout()
        Me.SuspendLayout()
        '
        'TV
        '
        Me.TV.AllowDrop = True
        Me.TV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TV.FullRowSelect = True
        Me.TV.ImageKey = "Disconnesso"
        Me.MyImageList1.SetImageList(Me.TV, True)
        Me.TV.Indent = 19
        Me.TV.ItemHeight = 16
        Me.TV.Location = New System.Drawing.Point(4, 0)
        Me.TV.Name = "TV"
        Me.TV.SelectedImageKey = "Disconnesso"
        Me.TV.Size = New System.Drawing.Size(154, 333)
        Me.TV.TabIndex = 2
        '
        'VSplitter
        '
        Me.VSplitter.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.VSplitter.Location = New System.Drawing.Point(162, 0)
        Me.VSplitter.Name = "VSplitter"
        Me.VSplitter.Size = New System.Drawing.Size(5, 333)
        Me.VSplitter.TabIndex = 16
        Me.VSplitter.TabStop = False
        '
        'grd
        '
        Me.grd.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.grd.AllowEditing = False
        Me.grd.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.grd.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grd.AutoGenerateColumns = False
        Me.grd.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
        Me.grd.ColumnInfo = resources.GetString("grd.ColumnInfo")
        Me.grd.DataSource = Me.bsVariabile
        Me.grd.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.grd.ExtendLastCol = True
        Me.grd.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.grd.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.grd.Location = New System.Drawing.Point(4, 0)
        Me.grd.Margin = New System.Windows.Forms.Padding(0)
        Me.grd.Name = "grd"
        Me.grd.Rows.Count = 1
        Me.grd.Rows.DefaultSize = 18
        Me.grd.Rows.MaxSize = 20
        Me.grd.Rows.MinSize = 20
        Me.grd.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.grd.Size = New System.Drawing.Size(518, 333)
        Me.grd.StyleInfo = resources.GetString("grd.StyleInfo")
        Me.grd.TabIndex = 17
        Me.grd.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Lines
        Me.grd.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'bsVariabile
        '
        Me.bsVariabile.DataSource = GetType(Landador.Driver.Variabile)
        '
        'pnlSX
        '
        Me.pnlSX.Controls.Add(Me.TV)
        Me.pnlSX.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlSX.Location = New System.Drawing.Point(0, 0)
        Me.pnlSX.Name = "pnlSX"
        Me.pnlSX.Size = New System.Drawing.Size(162, 333)
        Me.pnlSX.TabIndex = 18
        '
        'pnlDX
        '
        Me.pnlDX.Controls.Add(Me.grd)
        Me.pnlDX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDX.Location = New System.Drawing.Point(167, 0)
        Me.pnlDX.Name = "pnlDX"
        Me.pnlDX.Size = New System.Drawing.Size(526, 333)
        Me.pnlDX.TabIndex = 19
        '
        'S7Control
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlDX)
        Me.Controls.Add(Me.VSplitter)
        Me.Controls.Add(Me.pnlSX)
        Me.Name = "S7Control"
        Me.Size = New System.Drawing.Size(693, 333)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsVariabile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSX.ResumeLayout(False)
        Me.pnlDX.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TV As Controlli.TreeViewEx
    Friend WithEvents MyImageList1 As Controlli.IconImageList
    Friend WithEvents VSplitter As System.Windows.Forms.Splitter
    Friend WithEvents grd As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents bsVariabile As System.Windows.Forms.BindingSource
    Friend WithEvents pnlSX As System.Windows.Forms.Panel
    Friend WithEvents pnlDX As System.Windows.Forms.Panel

End Class
