Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVariabili
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVariabili))
        Me.lblNome = New System.Windows.Forms.Label()
        Me.txtNome = New Landador.Controlli.RegExTextBox2()
        Me.txtDescrizione = New System.Windows.Forms.TextBox()
        Me.lblDescrizione = New System.Windows.Forms.Label()
        Me.lblIndirizzo = New System.Windows.Forms.Label()
        Me.lblRefreshTime = New System.Windows.Forms.Label()
        Me.lblTipo = New System.Windows.Forms.Label()
        Me.cmbTipo = New Landador.Controlli.ComboBoxEx2()
        Me.chkAttivo = New System.Windows.Forms.CheckBox()
        Me.cmbTipoDati = New Landador.Controlli.ComboBoxEx2()
        Me.lblTipoDato = New System.Windows.Forms.Label()
        Me.OleDbCommand1 = New System.Data.OleDb.OleDbCommand()
        Me.OleDbCommand2 = New System.Data.OleDb.OleDbCommand()
        Me.lblAttivo = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtRefreshTime = New Landador.Controlli.NumericUpDownEx()
        Me.txtDB = New Landador.Controlli.NumericUpDownEx()
        Me.txtIndirizzo = New Landador.Controlli.NumericUpDownEx()
        Me.cmbBit = New Landador.Controlli.ComboBoxEx2()
        Me.txtLength = New Landador.Controlli.NumericUpDownEx()
        Me.txtRowHigh = New Landador.Controlli.RegExTextBox2()
        Me.txtRowLow = New Landador.Controlli.RegExTextBox2()
        Me.txtScaledHigh = New Landador.Controlli.RegExTextBox2()
        Me.txtScaledLow = New Landador.Controlli.RegExTextBox2()
        Me.lblBitString = New System.Windows.Forms.Label()
        Me.btnDuplica = New Landador.Controlli.ButtonEx2()
        Me.tc = New Landador.Controlli.TabControlEx()
        Me.tpProperty = New System.Windows.Forms.TabPage()
        Me.lblNotazioneSiemens = New System.Windows.Forms.Label()
        Me.lblNotazioneSiemensLbl = New System.Windows.Forms.Label()
        Me.lblDB = New System.Windows.Forms.Label()
        Me.lblIndirizzo2 = New System.Windows.Forms.Label()
        Me.tpScaling = New System.Windows.Forms.TabPage()
        Me.lblRangeScaled = New System.Windows.Forms.Label()
        Me.lblLow = New System.Windows.Forms.Label()
        Me.lblRangeRow = New System.Windows.Forms.Label()
        Me.lblDataType = New System.Windows.Forms.Label()
        Me.lblTipoDato2 = New System.Windows.Forms.Label()
        Me.lblHigh = New System.Windows.Forms.Label()
        Me.chkScalingEnabled = New System.Windows.Forms.CheckBox()
        Me.MyImageList1 = New Landador.Controlli.IconImageList()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        CType(Me.txtRefreshTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tc.SuspendLayout()
        Me.tpProperty.SuspendLayout()
        Me.tpScaling.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.Name = "lblNome"
        '
        'txtNome
        '
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Pattern = "^(\w(.*\s*\w*))$"
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.VAR_NAME
        Me.TT.SetToolTip(Me.txtNome, resources.GetString("txtNome.ToolTip"))
        '
        'txtDescrizione
        '
        resources.ApplyResources(Me.txtDescrizione, "txtDescrizione")
        Me.txtDescrizione.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDescrizione.Name = "txtDescrizione"
        Me.TT.SetToolTip(Me.txtDescrizione, resources.GetString("txtDescrizione.ToolTip"))
        '
        'lblDescrizione
        '
        resources.ApplyResources(Me.lblDescrizione, "lblDescrizione")
        Me.lblDescrizione.Name = "lblDescrizione"
        '
        'lblIndirizzo
        '
        resources.ApplyResources(Me.lblIndirizzo, "lblIndirizzo")
        Me.lblIndirizzo.Name = "lblIndirizzo"
        '
        'lblRefreshTime
        '
        resources.ApplyResources(Me.lblRefreshTime, "lblRefreshTime")
        Me.lblRefreshTime.Name = "lblRefreshTime"
        '
        'lblTipo
        '
        resources.ApplyResources(Me.lblTipo, "lblTipo")
        Me.lblTipo.Name = "lblTipo"
        '
        'cmbTipo
        '
        resources.ApplyResources(Me.cmbTipo, "cmbTipo")
        Me.cmbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipo.Name = "cmbTipo"
        Me.TT.SetToolTip(Me.cmbTipo, resources.GetString("cmbTipo.ToolTip"))
        '
        'chkAttivo
        '
        resources.ApplyResources(Me.chkAttivo, "chkAttivo")
        Me.chkAttivo.Name = "chkAttivo"
        Me.TT.SetToolTip(Me.chkAttivo, resources.GetString("chkAttivo.ToolTip"))
        '
        'cmbTipoDati
        '
        resources.ApplyResources(Me.cmbTipoDati, "cmbTipoDati")
        Me.cmbTipoDati.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDati.Name = "cmbTipoDati"
        Me.TT.SetToolTip(Me.cmbTipoDati, resources.GetString("cmbTipoDati.ToolTip"))
        '
        'lblTipoDato
        '
        resources.ApplyResources(Me.lblTipoDato, "lblTipoDato")
        Me.lblTipoDato.Name = "lblTipoDato"
        '
        'OleDbCommand1
        '
        Me.OleDbCommand1.CommandText = "SELECT ID_TipoDati, TipoDati FROM TipoDati"
        '
        'OleDbCommand2
        '
        Me.OleDbCommand2.CommandText = "SELECT ID_TipoDati, TipoDati FROM TipoDati"
        '
        'lblAttivo
        '
        resources.ApplyResources(Me.lblAttivo, "lblAttivo")
        Me.lblAttivo.Name = "lblAttivo"
        '
        'txtRefreshTime
        '
        Me.txtRefreshTime.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        resources.ApplyResources(Me.txtRefreshTime, "txtRefreshTime")
        Me.txtRefreshTime.Name = "txtRefreshTime"
        Me.TT.SetToolTip(Me.txtRefreshTime, resources.GetString("txtRefreshTime.ToolTip"))
        '
        'txtDB
        '
        resources.ApplyResources(Me.txtDB, "txtDB")
        Me.txtDB.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.txtDB.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtDB.Name = "txtDB"
        Me.TT.SetToolTip(Me.txtDB, resources.GetString("txtDB.ToolTip"))
        Me.txtDB.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtIndirizzo
        '
        resources.ApplyResources(Me.txtIndirizzo, "txtIndirizzo")
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.TT.SetToolTip(Me.txtIndirizzo, resources.GetString("txtIndirizzo.ToolTip"))
        '
        'cmbBit
        '
        resources.ApplyResources(Me.cmbBit, "cmbBit")
        Me.cmbBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBit.Items.AddRange(New Object() {resources.GetString("cmbBit.Items"), resources.GetString("cmbBit.Items1"), resources.GetString("cmbBit.Items2"), resources.GetString("cmbBit.Items3"), resources.GetString("cmbBit.Items4"), resources.GetString("cmbBit.Items5"), resources.GetString("cmbBit.Items6"), resources.GetString("cmbBit.Items7")})
        Me.cmbBit.Name = "cmbBit"
        Me.TT.SetToolTip(Me.cmbBit, resources.GetString("cmbBit.ToolTip"))
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Maximum = New Decimal(New Integer() {220, 0, 0, 0})
        Me.txtLength.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtLength.Name = "txtLength"
        Me.TT.SetToolTip(Me.txtLength, resources.GetString("txtLength.ToolTip"))
        Me.txtLength.Value = New Decimal(New Integer() {220, 0, 0, 0})
        '
        'txtRowHigh
        '
        Me.txtRowHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtRowHigh, "txtRowHigh")
        Me.txtRowHigh.MaxValue = "1000"
        Me.txtRowHigh.MinValue = "0"
        Me.txtRowHigh.Name = "txtRowHigh"
        Me.txtRowHigh.Pattern = "^(([-+]?[0-9]+[,]?[0-9]*([eE][-+]?[0-9]+)?))$"
        Me.txtRowHigh.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        Me.txtRowHigh.RegExType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        '
        'txtRowLow
        '
        Me.txtRowLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtRowLow, "txtRowLow")
        Me.txtRowLow.MaxValue = "1000"
        Me.txtRowLow.MinValue = "0"
        Me.txtRowLow.Name = "txtRowLow"
        Me.txtRowLow.Pattern = "^(([-+]?[0-9]+[,]?[0-9]*([eE][-+]?[0-9]+)?))$"
        Me.txtRowLow.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        Me.txtRowLow.RegExType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        '
        'txtScaledHigh
        '
        Me.txtScaledHigh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtScaledHigh, "txtScaledHigh")
        Me.txtScaledHigh.MaxValue = "1000"
        Me.txtScaledHigh.MinValue = "0"
        Me.txtScaledHigh.Name = "txtScaledHigh"
        Me.txtScaledHigh.Pattern = "^(([-+]?[0-9]+[,]?[0-9]*([eE][-+]?[0-9]+)?))$"
        Me.txtScaledHigh.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        Me.txtScaledHigh.RegExType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        '
        'txtScaledLow
        '
        Me.txtScaledLow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtScaledLow, "txtScaledLow")
        Me.txtScaledLow.MaxValue = "1000"
        Me.txtScaledLow.MinValue = "0"
        Me.txtScaledLow.Name = "txtScaledLow"
        Me.txtScaledLow.Pattern = "^(([-+]?[0-9]+[,]?[0-9]*([eE][-+]?[0-9]+)?))$"
        Me.txtScaledLow.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        Me.txtScaledLow.RegExType = Landador.RegularExpressions.RegExp.Patterns.NUMBER
        '
        'lblBitString
        '
        resources.ApplyResources(Me.lblBitString, "lblBitString")
        Me.lblBitString.Name = "lblBitString"
        '
        'btnDuplica
        '
        resources.ApplyResources(Me.btnDuplica, "btnDuplica")
        Me.btnDuplica.Name = "btnDuplica"
        Me.btnDuplica.UseVisualStyleBackColor = True
        '
        'tc
        '
        Me.tc.Bevel = True
        Me.tc.Controls.Add(Me.tpProperty)
        Me.tc.Controls.Add(Me.tpScaling)
        resources.ApplyResources(Me.tc, "tc")
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tc.TabColorDarker = True
        Me.tc.UseBackColorBehindTabs = True
        '
        'tpProperty
        '
        Me.tpProperty.Controls.Add(Me.txtLength)
        Me.tpProperty.Controls.Add(Me.lblNotazioneSiemens)
        Me.tpProperty.Controls.Add(Me.lblNotazioneSiemensLbl)
        Me.tpProperty.Controls.Add(Me.txtDB)
        Me.tpProperty.Controls.Add(Me.txtIndirizzo)
        Me.tpProperty.Controls.Add(Me.cmbBit)
        Me.tpProperty.Controls.Add(Me.lblDB)
        Me.tpProperty.Controls.Add(Me.lblIndirizzo2)
        Me.tpProperty.Controls.Add(Me.txtNome)
        Me.tpProperty.Controls.Add(Me.lblNome)
        Me.tpProperty.Controls.Add(Me.txtRefreshTime)
        Me.tpProperty.Controls.Add(Me.lblDescrizione)
        Me.tpProperty.Controls.Add(Me.lblIndirizzo)
        Me.tpProperty.Controls.Add(Me.lblBitString)
        Me.tpProperty.Controls.Add(Me.lblRefreshTime)
        Me.tpProperty.Controls.Add(Me.txtDescrizione)
        Me.tpProperty.Controls.Add(Me.lblTipo)
        Me.tpProperty.Controls.Add(Me.cmbTipo)
        Me.tpProperty.Controls.Add(Me.lblAttivo)
        Me.tpProperty.Controls.Add(Me.chkAttivo)
        Me.tpProperty.Controls.Add(Me.lblTipoDato)
        Me.tpProperty.Controls.Add(Me.cmbTipoDati)
        resources.ApplyResources(Me.tpProperty, "tpProperty")
        Me.tpProperty.Name = "tpProperty"
        '
        'lblNotazioneSiemens
        '
        Me.lblNotazioneSiemens.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblNotazioneSiemens.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblNotazioneSiemens, "lblNotazioneSiemens")
        Me.lblNotazioneSiemens.ForeColor = System.Drawing.Color.Blue
        Me.lblNotazioneSiemens.Name = "lblNotazioneSiemens"
        '
        'lblNotazioneSiemensLbl
        '
        resources.ApplyResources(Me.lblNotazioneSiemensLbl, "lblNotazioneSiemensLbl")
        Me.lblNotazioneSiemensLbl.Name = "lblNotazioneSiemensLbl"
        '
        'lblDB
        '
        resources.ApplyResources(Me.lblDB, "lblDB")
        Me.lblDB.Name = "lblDB"
        '
        'lblIndirizzo2
        '
        resources.ApplyResources(Me.lblIndirizzo2, "lblIndirizzo2")
        Me.lblIndirizzo2.Name = "lblIndirizzo2"
        '
        'tpScaling
        '
        Me.tpScaling.Controls.Add(Me.txtScaledLow)
        Me.tpScaling.Controls.Add(Me.lblRangeScaled)
        Me.tpScaling.Controls.Add(Me.txtScaledHigh)
        Me.tpScaling.Controls.Add(Me.txtRowLow)
        Me.tpScaling.Controls.Add(Me.lblLow)
        Me.tpScaling.Controls.Add(Me.lblRangeRow)
        Me.tpScaling.Controls.Add(Me.lblDataType)
        Me.tpScaling.Controls.Add(Me.lblTipoDato2)
        Me.tpScaling.Controls.Add(Me.txtRowHigh)
        Me.tpScaling.Controls.Add(Me.lblHigh)
        Me.tpScaling.Controls.Add(Me.chkScalingEnabled)
        resources.ApplyResources(Me.tpScaling, "tpScaling")
        Me.tpScaling.Name = "tpScaling"
        '
        'lblRangeScaled
        '
        resources.ApplyResources(Me.lblRangeScaled, "lblRangeScaled")
        Me.lblRangeScaled.Name = "lblRangeScaled"
        '
        'lblLow
        '
        resources.ApplyResources(Me.lblLow, "lblLow")
        Me.lblLow.Name = "lblLow"
        '
        'lblRangeRow
        '
        resources.ApplyResources(Me.lblRangeRow, "lblRangeRow")
        Me.lblRangeRow.Name = "lblRangeRow"
        '
        'lblDataType
        '
        Me.lblDataType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblDataType, "lblDataType")
        Me.lblDataType.Name = "lblDataType"
        '
        'lblTipoDato2
        '
        resources.ApplyResources(Me.lblTipoDato2, "lblTipoDato2")
        Me.lblTipoDato2.Name = "lblTipoDato2"
        '
        'lblHigh
        '
        resources.ApplyResources(Me.lblHigh, "lblHigh")
        Me.lblHigh.Name = "lblHigh"
        '
        'chkScalingEnabled
        '
        resources.ApplyResources(Me.chkScalingEnabled, "chkScalingEnabled")
        Me.chkScalingEnabled.Name = "chkScalingEnabled"
        Me.chkScalingEnabled.UseVisualStyleBackColor = True
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        '
        'frmVariabili
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.tc)
        Me.Controls.Add(Me.btnDuplica)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVariabili"
        Me.ShowInTaskbar = False
        Me.Tag = "Variabili.htm"
        CType(Me.txtRefreshTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tc.ResumeLayout(False)
        Me.tpProperty.ResumeLayout(False)
        Me.tpProperty.PerformLayout()
        Me.tpScaling.ResumeLayout(False)
        Me.tpScaling.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    Friend WithEvents txtDescrizione As System.Windows.Forms.TextBox
    Friend WithEvents lblDescrizione As System.Windows.Forms.Label
    Friend WithEvents lblIndirizzo As System.Windows.Forms.Label
    Friend WithEvents lblRefreshTime As System.Windows.Forms.Label
    Friend WithEvents lblTipo As System.Windows.Forms.Label
    Friend WithEvents cmbTipo As Landador.Controlli.ComboBoxEx2
    Friend WithEvents chkAttivo As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTipoDati As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblTipoDato As System.Windows.Forms.Label
    Friend WithEvents OleDbCommand1 As System.Data.OleDb.OleDbCommand
    Friend WithEvents OleDbCommand2 As System.Data.OleDb.OleDbCommand
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents lblAttivo As System.Windows.Forms.Label
    Friend WithEvents lblBitString As System.Windows.Forms.Label
    Friend WithEvents cmbBit As Landador.Controlli.ComboBoxEx2
    Friend WithEvents txtIndirizzo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtRefreshTime As Landador.Controlli.NumericUpDownEx
    Friend WithEvents btnDuplica As Landador.Controlli.ButtonEx2
    Friend WithEvents tc As Landador.Controlli.TabControlEx
    Friend WithEvents tpProperty As System.Windows.Forms.TabPage
    Friend WithEvents tpScaling As System.Windows.Forms.TabPage
    Friend WithEvents txtScaledLow As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblRangeScaled As System.Windows.Forms.Label
    Friend WithEvents txtScaledHigh As Landador.Controlli.RegExTextBox2
    Friend WithEvents txtRowLow As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblLow As System.Windows.Forms.Label
    Friend WithEvents lblRangeRow As System.Windows.Forms.Label
    Friend WithEvents lblDataType As System.Windows.Forms.Label
    Friend WithEvents lblTipoDato2 As System.Windows.Forms.Label
    Friend WithEvents txtRowHigh As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblHigh As System.Windows.Forms.Label
    Friend WithEvents chkScalingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents MyImageList1 As Landador.Controlli.IconImageList
    Friend WithEvents txtDB As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblDB As System.Windows.Forms.Label
    Friend WithEvents lblIndirizzo2 As Label
    Friend WithEvents lblNotazioneSiemens As Label
    Friend WithEvents lblNotazioneSiemensLbl As Label
    Friend WithEvents txtLength As Landador.Controlli.NumericUpDownEx
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
End Class
End Namespace
