Namespace Passwordstate
    Public Class WebServer

        ''' <summary>
        ''' Adds the GUID1 appSetting to the site's web.config: a new GUID when bNewGUID is True,
        ''' otherwise sGUID.
        ''' </summary>
        Public Shared Sub WriteGUID1ToWebConfigFile(ByVal bNewGUID As Boolean, ByVal sGUID As String)
            If bNewGUID = True Then sGUID = Guid.NewGuid().ToString()
            Dim webConfig As System.Configuration.Configuration = WebConfigurationManager.OpenWebConfiguration("~")
            webConfig.AppSettings.Settings.Add("GUID1", sGUID)
            webConfig.Save(ConfigurationSaveMode.Modified)
        End Sub

    End Class
End Namespace
