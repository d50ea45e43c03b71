Namespace Passwordstate
    ''' <summary>
    ''' The setup wizard's state: its stage and high-availability option as saved in web.config's
    ''' appSettings, its install log and the operating system's FIPS policy.
    ''' </summary>
    Public Class Setup

        Private Shared ReadOnly Property InstallLogFile As String
            Get
                Return HttpContext.Current.Server.MapPath("~/App_Data/InstallLog.txt")
            End Get
        End Property

        Public Shared Sub Read_SetupStage()
            HttpContext.Current.Session("SetupStage") = ConfigurationManager.AppSettings("SetupStage")
        End Sub

        ''' <summary>
        ''' HighAvailabilityOption is "Passive" on the passive node of a high-availability pair.
        ''' </summary>
        Public Shared Sub Read_HighAvailabilityOption()
            HttpContext.Current.Session("PassiveNode") = (ConfigurationManager.AppSettings("HighAvailabilityOption") = "Passive")
        End Sub

        Public Shared Sub UpdateInstallLogFile(ByVal sText As String)
            File.AppendAllText(InstallLogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sText & Environment.NewLine)
        End Sub

        Public Shared Sub DeleteInstallLogFile()
            If File.Exists(InstallLogFile) Then File.Delete(InstallLogFile)
        End Sub

        ''' <summary>
        ''' FIPS mode is on when the Windows policy value FipsAlgorithmPolicy\Enabled is 1.
        ''' </summary>
        Public Shared Sub QueryFIPSMode()
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Lsa\FipsAlgorithmPolicy")
                HttpContext.Current.Session("FIPSMode") = (key IsNot Nothing AndAlso CInt(key.GetValue("Enabled", 0)) = 1)
            End Using
        End Sub

    End Class
End Namespace
