Namespace Finestre
    ''' <summary>
    ''' The About window, built in code: the logo, the texts set by the caller and the text of the
    ''' licence-terms file (FileInfo) when that file exists.
    ''' </summary>
    Friend Class frmAbout
        Inherits System.Windows.Forms.Form

        Public Property LogoImage As Image
        Public Property Web As String
        Public Property Email As String
        Public Property ApplicationName As String
        Public Property Version As String
        Public Property Company As String
        Public Property Copyright As String
        Public Property ByLandador As Boolean
        ''' <summary>
        ''' Path of the licence-terms file. Left unset or naming a missing file, it leaves the terms
        ''' box empty.
        ''' </summary>
        Public Property FileInfo As String

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(470, 380)
        End Sub

        ''' <summary>
        ''' Reads the properties when called and turns them into new controls, so set them first.
        ''' Each call adds another set of controls.
        ''' </summary>
        Public Sub ShowAbout(ByVal owner As IWin32Window)
            Dim w As Integer = ClientSize.Width
            ' Any UI language other than English gets the Italian title. Only the title is
            ' localised.
            Dim it As Boolean = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName <> "en"
            Text = If(it, "Informazioni su ", "About ") & ApplicationName
            ' w - 92 with width 80 leaves a 12-pixel right margin, matching the left one. At width
            ' 470 the button starts at x = 378.
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Bounds = New Rectangle(w - 92, 344, 80, 26)}
            Dim termini As String = String.Empty
            ' In Visual Basic, Nothing compares equal to String.Empty, so an unset FileInfo skips
            ' the file check as well.
            If FileInfo <> String.Empty AndAlso IO.File.Exists(FileInfo) Then termini = IO.File.ReadAllText(FileInfo)
            Controls.Add(New PictureBox With {.Image = LogoImage, .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(12, 12, 128, 64)})
            ' Holds six values, one per line. A value left empty still takes a blank line.
            Controls.Add(New Label With {.Bounds = New Rectangle(152, 12, w - 164, 116),
                .Text = String.Join(vbCrLf, ApplicationName, Version, Company, Copyright, Web, Email)})
            ' Spans y = 136 to 334, ending just above the OK button at y = 344.
            Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                .Bounds = New Rectangle(12, 136, w - 24, 198), .Text = termini})
            Controls.Add(ok)
            ' Enter presses OK, and its DialogResult closes the modal dialog.
            AcceptButton = ok
            ShowDialog(owner)
        End Sub

    End Class
End Namespace
