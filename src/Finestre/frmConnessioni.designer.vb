Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmConnessioni
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnessioni))
        Me.lblNome = New System.Windows.Forms.Label()
        Me.txtNome = New Landador.Controlli.RegExTextBox2()
        Me.txtDescrizione = New System.Windows.Forms.TextBox()
        Me.lblDescrizione = New System.Windows.Forms.Label()
        Me.lblWatchTime = New System.Windows.Forms.Label()
        Me.txtRemotePort = New Landador.Controlli.NumericUpDownEx()
        Me.lblRemotePort = New System.Windows.Forms.Label()
        Me.txtRemoteHost = New Landador.Controlli.RegExTextBox2()
        Me.lblRemoteHost = New System.Windows.Forms.Label()
        Me.lblDelay = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtWatchTime = New Landador.Controlli.NumericUpDownEx()
        Me.txtDelay = New Landador.Controlli.NumericUpDownEx()
        Me.chkEnableRefreshTime = New System.Windows.Forms.CheckBox()
        Me.txtRefreshTime = New System.Windows.Forms.NumericUpDown()
        Me.txtMaxByteData = New Landador.Controlli.NumericUpDownEx()
        Me.txtTimeout = New Landador.Controlli.NumericUpDownEx()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.txtRemoteHost2 = New Landador.Controlli.RegExTextBox2()
        Me.txtRemotePort2 = New Landador.Controlli.NumericUpDownEx()
        Me.lblRefreshTime = New System.Windows.Forms.Label()
        Me.lblMaxByteData = New System.Windows.Forms.Label()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.cmbCpuType = New Landador.Controlli.ComboBoxEx2()
        Me.lblCpuType = New System.Windows.Forms.Label()
        Me.txtRack = New Landador.Controlli.NumericUpDownEx()
        Me.lblRack = New System.Windows.Forms.Label()
        Me.txtSlot = New Landador.Controlli.NumericUpDownEx()
        Me.lblSlot = New System.Windows.Forms.Label()
        Me.txtRemoteTSAPlo = New Landador.Controlli.NumericUpDownEx()
        Me.lblRemoteTSAP = New System.Windows.Forms.Label()
        Me.txtLocalTSAPlo = New Landador.Controlli.NumericUpDownEx()
        Me.lblLocalTSAP = New System.Windows.Forms.Label()
        Me.txtLocalTSAPhi = New Landador.Controlli.NumericUpDownEx()
        Me.txtRemoteTSAPhi = New Landador.Controlli.NumericUpDownEx()
        Me.lblAttivo = New System.Windows.Forms.Label()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.gbPrimario = New Landador.Controlli.GroupBoxEx()
        Me.gbSecondario = New Landador.Controlli.GroupBoxEx()
        Me.lblRemoteHost2 = New System.Windows.Forms.Label()
        Me.lblRemotePort2 = New System.Windows.Forms.Label()
        Me.lblRack2 = New System.Windows.Forms.Label()
        Me.txtRack2 = New Landador.Controlli.NumericUpDownEx()
        Me.lblSlot2 = New System.Windows.Forms.Label()
        Me.txtSlot2 = New Landador.Controlli.NumericUpDownEx()
        Me.lblLocalTSAP2 = New System.Windows.Forms.Label()
        Me.txtLocalTSAP2lo = New Landador.Controlli.NumericUpDownEx()
        Me.lblRemoteTSAP2 = New System.Windows.Forms.Label()
        Me.txtRemoteTSAP2lo = New Landador.Controlli.NumericUpDownEx()
        Me.txtLocalTSAP2hi = New Landador.Controlli.NumericUpDownEx()
        Me.txtRemoteTSAP2hi = New Landador.Controlli.NumericUpDownEx()
        Me.MyImageList1 = New Landador.Controlli.IconImageList()
        CType(Me.txtRemotePort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWatchTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRefreshTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxByteData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemotePort2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSlot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemoteTSAPlo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocalTSAPlo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocalTSAPhi, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemoteTSAPhi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPrimario.SuspendLayout()
        Me.gbSecondario.SuspendLayout()
        CType(Me.txtRack2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSlot2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocalTSAP2lo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemoteTSAP2lo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocalTSAP2hi, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemoteTSAP2hi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.Name = "lblNome"
        '
        'txtNome
        '
        Me.txtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Pattern = "^((\w{1,32}))$"
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.nome_task_driver
        Me.txtNome.RegExType = Landador.RegularExpressions.RegExp.Patterns.nome_task_driver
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
        'lblWatchTime
        '
        resources.ApplyResources(Me.lblWatchTime, "lblWatchTime")
        Me.lblWatchTime.Name = "lblWatchTime"
        '
        'txtRemotePort
        '
        resources.ApplyResources(Me.txtRemotePort, "txtRemotePort")
        Me.txtRemotePort.Maximum = New Decimal(New Integer() {65565, 0, 0, 0})
        Me.txtRemotePort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtRemotePort.Name = "txtRemotePort"
        Me.TT.SetToolTip(Me.txtRemotePort, resources.GetString("txtRemotePort.ToolTip"))
        Me.txtRemotePort.Value = New Decimal(New Integer() {102, 0, 0, 0})
        '
        'lblRemotePort
        '
        resources.ApplyResources(Me.lblRemotePort, "lblRemotePort")
        Me.lblRemotePort.Name = "lblRemotePort"
        '
        'txtRemoteHost
        '
        Me.txtRemoteHost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtRemoteHost, "txtRemoteHost")
        Me.txtRemoteHost.Name = "txtRemoteHost"
        Me.txtRemoteHost.Pattern = resources.GetString("txtRemoteHost.Pattern")
        Me.txtRemoteHost.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.ipaddress
        Me.txtRemoteHost.RegExType = Landador.RegularExpressions.RegExp.Patterns.ipaddress
        Me.TT.SetToolTip(Me.txtRemoteHost, resources.GetString("txtRemoteHost.ToolTip"))
        '
        'lblRemoteHost
        '
        resources.ApplyResources(Me.lblRemoteHost, "lblRemoteHost")
        Me.lblRemoteHost.Name = "lblRemoteHost"
        '
        'lblDelay
        '
        resources.ApplyResources(Me.lblDelay, "lblDelay")
        Me.lblDelay.Name = "lblDelay"
        '
        'txtWatchTime
        '
        resources.ApplyResources(Me.txtWatchTime, "txtWatchTime")
        Me.txtWatchTime.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.txtWatchTime.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtWatchTime.Name = "txtWatchTime"
        Me.TT.SetToolTip(Me.txtWatchTime, resources.GetString("txtWatchTime.ToolTip"))
        Me.txtWatchTime.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'txtDelay
        '
        resources.ApplyResources(Me.txtDelay, "txtDelay")
        Me.txtDelay.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtDelay.Name = "txtDelay"
        Me.TT.SetToolTip(Me.txtDelay, resources.GetString("txtDelay.ToolTip"))
        '
        'chkEnableRefreshTime
        '
        resources.ApplyResources(Me.chkEnableRefreshTime, "chkEnableRefreshTime")
        Me.chkEnableRefreshTime.Name = "chkEnableRefreshTime"
        Me.TT.SetToolTip(Me.chkEnableRefreshTime, resources.GetString("chkEnableRefreshTime.ToolTip"))
        '
        'txtRefreshTime
        '
        resources.ApplyResources(Me.txtRefreshTime, "txtRefreshTime")
        Me.txtRefreshTime.Name = "txtRefreshTime"
        Me.TT.SetToolTip(Me.txtRefreshTime, resources.GetString("txtRefreshTime.ToolTip"))
        '
        'txtMaxByteData
        '
        resources.ApplyResources(Me.txtMaxByteData, "txtMaxByteData")
        Me.txtMaxByteData.Name = "txtMaxByteData"
        Me.TT.SetToolTip(Me.txtMaxByteData, resources.GetString("txtMaxByteData.ToolTip"))
        '
        'txtTimeout
        '
        resources.ApplyResources(Me.txtTimeout, "txtTimeout")
        Me.txtTimeout.Name = "txtTimeout"
        Me.TT.SetToolTip(Me.txtTimeout, resources.GetString("txtTimeout.ToolTip"))
        '
        'chkActive
        '
        resources.ApplyResources(Me.chkActive, "chkActive")
        Me.chkActive.Name = "chkActive"
        Me.TT.SetToolTip(Me.chkActive, resources.GetString("chkActive.ToolTip"))
        '
        'txtRemoteHost2
        '
        Me.txtRemoteHost2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtRemoteHost2, "txtRemoteHost2")
        Me.txtRemoteHost2.Name = "txtRemoteHost2"
        Me.txtRemoteHost2.Pattern = resources.GetString("txtRemoteHost2.Pattern")
        Me.txtRemoteHost2.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.ipaddress
        Me.txtRemoteHost2.RegExType = Landador.RegularExpressions.RegExp.Patterns.ipaddress
        Me.TT.SetToolTip(Me.txtRemoteHost2, resources.GetString("txtRemoteHost2.ToolTip"))
        Me.txtRemoteHost2.ZeroOrOne = True
        '
        'txtRemotePort2
        '
        resources.ApplyResources(Me.txtRemotePort2, "txtRemotePort2")
        Me.txtRemotePort2.Maximum = New Decimal(New Integer() {65565, 0, 0, 0})
        Me.txtRemotePort2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtRemotePort2.Name = "txtRemotePort2"
        Me.TT.SetToolTip(Me.txtRemotePort2, resources.GetString("txtRemotePort2.ToolTip"))
        Me.txtRemotePort2.Value = New Decimal(New Integer() {102, 0, 0, 0})
        '
        'lblRefreshTime
        '
        resources.ApplyResources(Me.lblRefreshTime, "lblRefreshTime")
        Me.lblRefreshTime.Name = "lblRefreshTime"
        '
        'lblMaxByteData
        '
        resources.ApplyResources(Me.lblMaxByteData, "lblMaxByteData")
        Me.lblMaxByteData.Name = "lblMaxByteData"
        '
        'lblTimeout
        '
        resources.ApplyResources(Me.lblTimeout, "lblTimeout")
        Me.lblTimeout.Name = "lblTimeout"
        '
        'cmbCpuType
        '
        resources.ApplyResources(Me.cmbCpuType, "cmbCpuType")
        Me.cmbCpuType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCpuType.FormattingEnabled = True
        Me.cmbCpuType.Name = "cmbCpuType"
        '
        'lblCpuType
        '
        resources.ApplyResources(Me.lblCpuType, "lblCpuType")
        Me.lblCpuType.Name = "lblCpuType"
        '
        'txtRack
        '
        resources.ApplyResources(Me.txtRack, "txtRack")
        Me.txtRack.Name = "txtRack"
        '
        'lblRack
        '
        resources.ApplyResources(Me.lblRack, "lblRack")
        Me.lblRack.Name = "lblRack"
        '
        'txtSlot
        '
        resources.ApplyResources(Me.txtSlot, "txtSlot")
        Me.txtSlot.Name = "txtSlot"
        '
        'lblSlot
        '
        resources.ApplyResources(Me.lblSlot, "lblSlot")
        Me.lblSlot.Name = "lblSlot"
        '
        'txtRemoteTSAPlo
        '
        resources.ApplyResources(Me.txtRemoteTSAPlo, "txtRemoteTSAPlo")
        Me.txtRemoteTSAPlo.Hexadecimal = True
        Me.txtRemoteTSAPlo.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtRemoteTSAPlo.Name = "txtRemoteTSAPlo"
        '
        'lblRemoteTSAP
        '
        resources.ApplyResources(Me.lblRemoteTSAP, "lblRemoteTSAP")
        Me.lblRemoteTSAP.Name = "lblRemoteTSAP"
        '
        'txtLocalTSAPlo
        '
        resources.ApplyResources(Me.txtLocalTSAPlo, "txtLocalTSAPlo")
        Me.txtLocalTSAPlo.Hexadecimal = True
        Me.txtLocalTSAPlo.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtLocalTSAPlo.Name = "txtLocalTSAPlo"
        '
        'lblLocalTSAP
        '
        resources.ApplyResources(Me.lblLocalTSAP, "lblLocalTSAP")
        Me.lblLocalTSAP.Name = "lblLocalTSAP"
        '
        'txtLocalTSAPhi
        '
        resources.ApplyResources(Me.txtLocalTSAPhi, "txtLocalTSAPhi")
        Me.txtLocalTSAPhi.Hexadecimal = True
        Me.txtLocalTSAPhi.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtLocalTSAPhi.Name = "txtLocalTSAPhi"
        '
        'txtRemoteTSAPhi
        '
        resources.ApplyResources(Me.txtRemoteTSAPhi, "txtRemoteTSAPhi")
        Me.txtRemoteTSAPhi.Hexadecimal = True
        Me.txtRemoteTSAPhi.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtRemoteTSAPhi.Name = "txtRemoteTSAPhi"
        '
        'lblAttivo
        '
        resources.ApplyResources(Me.lblAttivo, "lblAttivo")
        Me.lblAttivo.Name = "lblAttivo"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        '
        'gbPrimario
        '
        Me.gbPrimario.Controls.Add(Me.txtRemoteHost)
        Me.gbPrimario.Controls.Add(Me.lblRemoteHost)
        Me.gbPrimario.Controls.Add(Me.lblRemotePort)
        Me.gbPrimario.Controls.Add(Me.txtRemotePort)
        Me.gbPrimario.Controls.Add(Me.lblRack)
        Me.gbPrimario.Controls.Add(Me.txtRack)
        Me.gbPrimario.Controls.Add(Me.lblSlot)
        Me.gbPrimario.Controls.Add(Me.txtSlot)
        Me.gbPrimario.Controls.Add(Me.lblLocalTSAP)
        Me.gbPrimario.Controls.Add(Me.txtLocalTSAPlo)
        Me.gbPrimario.Controls.Add(Me.lblRemoteTSAP)
        Me.gbPrimario.Controls.Add(Me.txtRemoteTSAPlo)
        Me.gbPrimario.Controls.Add(Me.txtLocalTSAPhi)
        Me.gbPrimario.Controls.Add(Me.txtRemoteTSAPhi)
        resources.ApplyResources(Me.gbPrimario, "gbPrimario")
        Me.gbPrimario.Name = "gbPrimario"
        Me.gbPrimario.TabStop = False
        '
        'gbSecondario
        '
        Me.gbSecondario.Controls.Add(Me.txtRemoteHost2)
        Me.gbSecondario.Controls.Add(Me.lblRemoteHost2)
        Me.gbSecondario.Controls.Add(Me.lblRemotePort2)
        Me.gbSecondario.Controls.Add(Me.txtRemotePort2)
        Me.gbSecondario.Controls.Add(Me.lblRack2)
        Me.gbSecondario.Controls.Add(Me.txtRack2)
        Me.gbSecondario.Controls.Add(Me.lblSlot2)
        Me.gbSecondario.Controls.Add(Me.txtSlot2)
        Me.gbSecondario.Controls.Add(Me.lblLocalTSAP2)
        Me.gbSecondario.Controls.Add(Me.txtLocalTSAP2lo)
        Me.gbSecondario.Controls.Add(Me.lblRemoteTSAP2)
        Me.gbSecondario.Controls.Add(Me.txtRemoteTSAP2lo)
        Me.gbSecondario.Controls.Add(Me.txtLocalTSAP2hi)
        Me.gbSecondario.Controls.Add(Me.txtRemoteTSAP2hi)
        resources.ApplyResources(Me.gbSecondario, "gbSecondario")
        Me.gbSecondario.Name = "gbSecondario"
        Me.gbSecondario.TabStop = False
        '
        'lblRemoteHost2
        '
        resources.ApplyResources(Me.lblRemoteHost2, "lblRemoteHost2")
        Me.lblRemoteHost2.Name = "lblRemoteHost2"
        '
        'lblRemotePort2
        '
        resources.ApplyResources(Me.lblRemotePort2, "lblRemotePort2")
        Me.lblRemotePort2.Name = "lblRemotePort2"
        '
        'lblRack2
        '
        resources.ApplyResources(Me.lblRack2, "lblRack2")
        Me.lblRack2.Name = "lblRack2"
        '
        'txtRack2
        '
        resources.ApplyResources(Me.txtRack2, "txtRack2")
        Me.txtRack2.Name = "txtRack2"
        '
        'lblSlot2
        '
        resources.ApplyResources(Me.lblSlot2, "lblSlot2")
        Me.lblSlot2.Name = "lblSlot2"
        '
        'txtSlot2
        '
        resources.ApplyResources(Me.txtSlot2, "txtSlot2")
        Me.txtSlot2.Name = "txtSlot2"
        '
        'lblLocalTSAP2
        '
        resources.ApplyResources(Me.lblLocalTSAP2, "lblLocalTSAP2")
        Me.lblLocalTSAP2.Name = "lblLocalTSAP2"
        '
        'txtLocalTSAP2lo
        '
        resources.ApplyResources(Me.txtLocalTSAP2lo, "txtLocalTSAP2lo")
        Me.txtLocalTSAP2lo.Hexadecimal = True
        Me.txtLocalTSAP2lo.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtLocalTSAP2lo.Name = "txtLocalTSAP2lo"
        '
        'lblRemoteTSAP2
        '
        resources.ApplyResources(Me.lblRemoteTSAP2, "lblRemoteTSAP2")
        Me.lblRemoteTSAP2.Name = "lblRemoteTSAP2"
        '
        'txtRemoteTSAP2lo
        '
        resources.ApplyResources(Me.txtRemoteTSAP2lo, "txtRemoteTSAP2lo")
        Me.txtRemoteTSAP2lo.Hexadecimal = True
        Me.txtRemoteTSAP2lo.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtRemoteTSAP2lo.Name = "txtRemoteTSAP2lo"
        '
        'txtLocalTSAP2hi
        '
        resources.ApplyResources(Me.txtLocalTSAP2hi, "txtLocalTSAP2hi")
        Me.txtLocalTSAP2hi.Hexadecimal = True
        Me.txtLocalTSAP2hi.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtLocalTSAP2hi.Name = "txtLocalTSAP2hi"
        '
        'txtRemoteTSAP2hi
        '
        resources.ApplyResources(Me.txtRemoteTSAP2hi, "txtRemoteTSAP2hi")
        Me.txtRemoteTSAP2hi.Hexadecimal = True
        Me.txtRemoteTSAP2hi.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.txtRemoteTSAP2hi.Name = "txtRemoteTSAP2hi"
        '
        'frmConnessioni
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbSecondario)
        Me.Controls.Add(Me.gbPrimario)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.chkActive)
        Me.Controls.Add(Me.lblAttivo)
        Me.Controls.Add(Me.lblCpuType)
        Me.Controls.Add(Me.cmbCpuType)
        Me.Controls.Add(Me.chkEnableRefreshTime)
        Me.Controls.Add(Me.txtRefreshTime)
        Me.Controls.Add(Me.lblRefreshTime)
        Me.Controls.Add(Me.txtMaxByteData)
        Me.Controls.Add(Me.txtTimeout)
        Me.Controls.Add(Me.lblMaxByteData)
        Me.Controls.Add(Me.lblTimeout)
        Me.Controls.Add(Me.txtDelay)
        Me.Controls.Add(Me.txtWatchTime)
        Me.Controls.Add(Me.txtDescrizione)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.lblDelay)
        Me.Controls.Add(Me.lblWatchTime)
        Me.Controls.Add(Me.lblDescrizione)
        Me.Controls.Add(Me.lblNome)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnessioni"
        Me.ShowInTaskbar = False
        CType(Me.txtRemotePort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWatchTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRefreshTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxByteData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemotePort2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSlot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemoteTSAPlo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocalTSAPlo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocalTSAPhi, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemoteTSAPhi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPrimario.ResumeLayout(False)
        Me.gbPrimario.PerformLayout()
        Me.gbSecondario.ResumeLayout(False)
        Me.gbSecondario.PerformLayout()
        CType(Me.txtRack2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSlot2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocalTSAP2lo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemoteTSAP2lo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocalTSAP2hi, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemoteTSAP2hi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    Friend WithEvents txtDescrizione As System.Windows.Forms.TextBox
    Friend WithEvents lblDescrizione As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents lblWatchTime As System.Windows.Forms.Label
    Friend WithEvents lblRemotePort As System.Windows.Forms.Label
    Friend WithEvents txtRemoteHost As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblRemoteHost As System.Windows.Forms.Label
    Friend WithEvents lblDelay As System.Windows.Forms.Label
    Friend WithEvents txtRemotePort As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtWatchTime As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtDelay As Landador.Controlli.NumericUpDownEx
    Friend WithEvents MyImageList1 As Landador.Controlli.IconImageList
    Friend WithEvents chkEnableRefreshTime As System.Windows.Forms.CheckBox
    Friend WithEvents txtRefreshTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRefreshTime As System.Windows.Forms.Label
    Friend WithEvents txtMaxByteData As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtTimeout As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblMaxByteData As System.Windows.Forms.Label
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents cmbCpuType As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblCpuType As System.Windows.Forms.Label
    Friend WithEvents txtRack As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblRack As System.Windows.Forms.Label
    Friend WithEvents txtSlot As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblSlot As System.Windows.Forms.Label
    Friend WithEvents txtRemoteTSAPlo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblRemoteTSAP As System.Windows.Forms.Label
    Friend WithEvents txtLocalTSAPlo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblLocalTSAP As System.Windows.Forms.Label
    Friend WithEvents txtLocalTSAPhi As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtRemoteTSAPhi As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblAttivo As System.Windows.Forms.Label
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents gbPrimario As Landador.Controlli.GroupBoxEx
    Friend WithEvents gbSecondario As Landador.Controlli.GroupBoxEx
    Friend WithEvents txtRemoteHost2 As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblRemoteHost2 As System.Windows.Forms.Label
    Friend WithEvents lblRemotePort2 As System.Windows.Forms.Label
    Friend WithEvents txtRemotePort2 As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblRack2 As System.Windows.Forms.Label
    Friend WithEvents txtRack2 As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblSlot2 As System.Windows.Forms.Label
    Friend WithEvents txtSlot2 As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblLocalTSAP2 As System.Windows.Forms.Label
    Friend WithEvents txtLocalTSAP2lo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblRemoteTSAP2 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteTSAP2lo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtLocalTSAP2hi As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtRemoteTSAP2hi As Landador.Controlli.NumericUpDownEx
End Class
End Namespace
