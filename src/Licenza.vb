Imports System.Security.Cryptography
Imports System.Text
Imports Landador.Utils

''' <summary>
''' The licence of the program. The project holds no registration-code algorithm, so the licence
''' is always demo: no option is licensed and every registration code is refused. The demo limits
''' stay in the code that uses the options.
''' </summary>
Public Class Licenza

    Private Const ID_APPLICAZIONE As String = "LANDADOR"

    Public ReadOnly Property LicenzaOK As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>Option 1: dynamic variables.</summary>
    Public ReadOnly Property Option1LicenseIsOK As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>Option 3: the database module.</summary>
    Public ReadOnly Property Option3LicenseIsOK As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsLicenzaFull As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Called when the driver starts (True) and stops (False). The demo licence has no time or
    ''' point limit to watch while running.
    ''' </summary>
    Public Sub LicenseControl(ByVal attivo As Boolean)
    End Sub

    Public Function CheckIfLicenseIsValid() As Task
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Checks a registration code against this installation. No code is valid: the licence stays
    ''' demo.
    ''' </summary>
    Public Function Registra(ByVal codiceRegistrazione As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Installation code: application ID and hardware ID (8 characters each), platform and major
    ''' version in one byte, minor version, written in Base32 with separators.
    ''' </summary>
    Public Function GetInstallationCode() As String
        Dim id As String = If(IO.File.Exists("/etc/machine-id"), IO.File.ReadAllText("/etc/machine-id").Trim(), Environment.MachineName)
        Dim hw As String = BitConverter.ToString(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(id))).Replace("-", "").Substring(0, 8)
        Dim ver As Version = GetType(Licenza).Assembly.GetName().Version
        Dim payload As New List(Of Byte)(Base32.StringToBytes(ID_APPLICAZIONE & hw))
        Dim piattaforma As HardwareInfo.Platforms = If(Environment.OSVersion.Platform = PlatformID.Unix, HardwareInfo.Platforms.Linux32, HardwareInfo.Platforms.Windows32) + If(Environment.Is64BitOperatingSystem, 1, 0)
        payload.Add(CByte((piattaforma << 4) Or (ver.Major And &HF)))
        payload.Add(CByte(ver.Minor And &HFF))
        Return Base32.InserisciSeparatore(Base32.BytesToBase32(payload.ToArray()))
    End Function

    ''' <summary>
    ''' Registration dialog: shows the installation code and takes a registration code.
    ''' </summary>
    Public Sub ShowLicenceForm(ByVal owner As IWin32Window)
        Using f As New Form With {.Text = "Registration", .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(420, 150), .StartPosition = FormStartPosition.CenterParent}
            Dim txtInst As New TextBox With {.Left = 10, .Top = 28, .Width = 400, .ReadOnly = True, .Text = GetInstallationCode()}
            Dim txtReg As New TextBox With {.Left = 10, .Top = 80, .Width = 400}
            Dim btnReg As New Button With {.Text = "Register", .Left = 250, .Top = 115, .Width = 75}
            Dim btnChiudi As New Button With {.Text = "Close", .Left = 335, .Top = 115, .Width = 75, .DialogResult = DialogResult.Cancel}
            f.Controls.AddRange(New Control() {New Label With {.Text = "Installation code (demo licence):", .Left = 10, .Top = 8, .AutoSize = True}, txtInst,
                                               New Label With {.Text = "Registration code:", .Left = 10, .Top = 60, .AutoSize = True}, txtReg, btnReg, btnChiudi})
            f.CancelButton = btnChiudi
            AddHandler btnReg.Click, Sub()
                                         If Not Registra(txtReg.Text) Then MessageBox.Show(f, "The registration code is not valid.", f.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                     End Sub
            f.ShowDialog(owner)
        End Using
    End Sub

End Class
