<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestParsing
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblStringa = New System.Windows.Forms.Label()
        Me.txtStringa = New System.Windows.Forms.TextBox()
        Me.btnParse = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblStringa
        '
        Me.lblStringa.Location = New System.Drawing.Point(12, 9)
        Me.lblStringa.Name = "lblStringa"
        Me.lblStringa.Size = New System.Drawing.Size(137, 17)
        Me.lblStringa.TabIndex = 0
        Me.lblStringa.Text = "Stringa Variabile"
        Me.lblStringa.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringa
        '
        Me.txtStringa.Location = New System.Drawing.Point(155, 9)
        Me.txtStringa.Multiline = True
        Me.txtStringa.Name = "txtStringa"
        Me.txtStringa.Size = New System.Drawing.Size(166, 459)
        Me.txtStringa.TabIndex = 1
        Me.txtStringa.Text = "DB3.DBB5" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "DB.DBB5"
        '
        'btnParse
        '
        Me.btnParse.Location = New System.Drawing.Point(787, 9)
        Me.btnParse.Name = "btnParse"
        Me.btnParse.Size = New System.Drawing.Size(65, 22)
        Me.btnParse.TabIndex = 2
        Me.btnParse.Text = "Vai"
        Me.btnParse.UseVisualStyleBackColor = True
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(327, 9)
        Me.txtResult.Multiline = True
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(454, 459)
        Me.txtResult.TabIndex = 3
        '
        'frmTestParsing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(864, 480)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.btnParse)
        Me.Controls.Add(Me.txtStringa)
        Me.Controls.Add(Me.lblStringa)
        Me.Name = "frmTestParsing"
        Me.Text = "frmTestParsing"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStringa As System.Windows.Forms.Label
    Friend WithEvents txtStringa As System.Windows.Forms.TextBox
    Friend WithEvents btnParse As System.Windows.Forms.Button
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
End Class
