Namespace Database
    Friend Module modMain
        ''' <summary>
        ''' Set by LandadorApplication.Init / InitService; the module's only way back to the
        ''' application.
        ''' </summary>
        Friend Property LandadorApplication As IDatabaseApplication

        ''' <summary>
        ''' The module's windows take their texts from Testo each time they are built, so there is
        ''' nothing to switch.
        ''' </summary>
        Friend Sub UpdateLanguage()
        End Sub

        ''' <summary>
        ''' The text in the current UI language (Italian or English).
        ''' </summary>
        Friend Function Testo(en As String, it As String) As String
            Return If(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it", it, en)
        End Function
    End Module
End Namespace
