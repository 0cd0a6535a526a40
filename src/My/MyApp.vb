Namespace My
    ''' <summary>
    ''' The desktop program: initialises the application and opens the main window with it.
    ''' </summary>
    Friend Class MyApp
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Protected Overrides Sub OnCreateMainForm()
            Dim app As LandadorApplication = modMain.LandadorApplication
            app.Init(True, True)
            Dim f As New Finestre.frmMain(app)
            ' Set before the window loads: the connection nodes read it when a project opens.
            app.FormMain = f
            app.Logger.LogControl = f.LogControl
            Me.MainForm = f
        End Sub
    End Class
End Namespace
