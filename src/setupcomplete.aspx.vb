Imports System.Data.OleDb
Imports System.IO
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.Configuration
Imports Ionic.Zip
Imports Passwordstate


Partial Class setup_setupcomplete
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' On the first load only, this reads the setup stage and high-availability option into the
    ''' session and keeps Start disabled. It then redirects away unless setup is complete on an
    ''' active node, makes sure GUID1 exists in configuration, deletes the install log and abandons
    ''' the session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            Setup.Read_SetupStage()
            Setup.Read_HighAvailabilityOption()
            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            Setup.UpdateInstallLogFile("Setup Complete page starting to load.")

            Setup.QueryFIPSMode()

            ' Session.Timeout is in minutes, so 2880 gives the session two days.
            Session.Timeout = 2880
            StartButton.Enabled = False
            StartButton.OnClientClick = Nothing
            StartButton.CssClass = "stLink2_Disabled"

            ' Response.Redirect with one argument ends the request, so the steps below run only
            ' for a completed stage on a non-passive node.
            If Session("SetupStage") <> "Setup Complete" Then
                Response.Redirect("/setup/setupstage.aspx")
            End If

            If Session("PassiveNode") = True Then
                Response.Redirect("setupcomplete_ha.aspx")
            End If

            If ConfigurationManager.AppSettings("GUID1") Is Nothing Then
                WebServer.WriteGUID1ToWebConfigFile(True, "")
            End If

            Setup.DeleteInstallLogFile()

            ' Abandon takes effect when this request ends, so the session values read above stay
            ' usable while this page renders.
            Session.Abandon()
        End If
    End Sub

    ''' <summary>
    ''' The export takes two round trips. This postback disables the export button and enables
    ''' Start, then registers a startup script that clicks the second button, whose handler streams
    ''' the zip.
    ''' </summary>
    Protected Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click
        ExportKeysButton.Enabled = False
        ExportKeysButton.OnClientClick = Nothing
        ExportKeysButton.CssClass = "stLink2_Disabled"

        StartButton.Enabled = True
        ' The removed OnClick attribute and a client handler ending in return false keep Start
        ' from posting back; it only runs the script function.
        StartButton.Attributes.Remove("OnClick")
        StartButton.OnClientClick = "StartButtonClicked(); return false;"
        StartButton.CssClass = "stLink2"

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "JavaScript", "ClickExport2Button();", True)
    End Sub

    ''' <summary>
    ''' Secret1 and Secret2 come from appSettings and Secret3 and Secret4 from the database, all via
    ''' GetSplitKeys. They are joined into one text entry, encrypted into a zip under the session's
    ''' ZipProtection password, and written straight to the response.
    ''' </summary>
    Protected Sub ExportButton2_Click(sender As Object, e As EventArgs) Handles ExportButton2.Click
        Dim sData As String = Server.MapPath("~")
        Dim sZipContent As String = ""
        Dim strFilename As String

        GetSplitKeys()

        Setup.QueryFIPSMode()

        'buildup security key list for export file
        sZipContent = "Passwordstate Split Secrets" & Environment.NewLine
        sZipContent += "----------------------------------------------------------------------------------------------------------------------------------------------------" & Environment.NewLine
        sZipContent += "Secret1 = " & HttpContext.Current.Session("Secret1") & Environment.NewLine
        sZipContent += "Secret2 = " & HttpContext.Current.Session("Secret2") & Environment.NewLine
        sZipContent += "Secret3 = " & HttpContext.Current.Session("Secret3") & Environment.NewLine
        sZipContent += "Secret4 = " & HttpContext.Current.Session("Secret4") & Environment.NewLine

        ' Any leftover plain-text key file in the upload folder is deleted before and after
        ' streaming; this handler itself never writes the key text to disk.
        If File.Exists(sData & "upload\passwordstate_keys.txt") Then File.Delete(sData & "upload\passwordstate_keys.txt")


        'zip up file for downloading
        Response.Clear()
        ' With buffering off, the zip bytes reach the client as Save writes them.
        Response.BufferOutput = False

        ' The name carries year, abbreviated month, day and 24-hour time to the second, so
        ' repeated exports get distinct file names.
        strFilename = String.Format("passwordstate-keys-{0}.zip", DateTime.Now.ToString("yyyy-MMM-dd-HHmmss"))
        Response.ContentType = "application/zip"
        Response.AddHeader("content-disposition", "inline; filename=""" & strFilename & """")

        Using zip As ZipFile = New ZipFile()
            zip.Password = Session("ZipProtection")
            'also under FIPS: the library's AES comes from Aes.Create, which FIPS allows
            zip.Encryption = EncryptionAlgorithm.WinZipAes256
            ' UTF8Encoding(False) stores the text without a byte-order mark.
            zip.AddEntry("passwordstate_keys.txt", sZipContent, New System.Text.UTF8Encoding(False))
            zip.Save(Response.OutputStream)
        End Using

        Response.Flush()

        If File.Exists(sData & "upload\passwordstate_keys.txt") Then File.Delete(sData & "upload\passwordstate_keys.txt")

        ' The zip password is dropped from the session right after its single use.
        Session.Remove("ZipProtection")
        ' Ending the response stops page processing, so no page HTML is appended after the zip
        ' bytes.
        HttpContext.Current.Response.End()
    End Sub


    ''' <summary>
    ''' This fills Session Secret1 to Secret4 for the current request. If SystemSettings has several
    ''' rows, the loop keeps the last row's values; if it has none, Secret3 and Secret4 keep
    ''' whatever the session already held.
    ''' </summary>
    Public Shared Sub GetSplitKeys()
        Dim connection As OleDbConnection
        Dim command As OleDbCommand = Nothing
        Dim reader As OleDbDataReader = Nothing

        Dim sSQL As String = ""

        ' The SQL Server Native Client OLE DB provider is prefixed to the configured connection
        ' string.
        connection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
        Try
            connection.Open()

            sSQL = "SELECT Secret3, Secret4 FROM [SystemSettings]"
            command = New OleDbCommand(sSQL, connection)
            reader = command.ExecuteReader()

            If reader.HasRows = True Then
                While reader.Read()
                    HttpContext.Current.Session("Secret3") = reader("Secret3").ToString
                    HttpContext.Current.Session("Secret4") = reader("Secret4").ToString
                End While
            End If
        Finally
            ' These run even if opening or querying throws; the null checks skip objects that were
            ' never created.
            If reader IsNot Nothing Then reader.Dispose()
            If command IsNot Nothing Then command.Dispose()
            connection.Dispose()
        End Try

        ' This opens the application's root web.config to read Secret1 and Secret2 from its
        ' appSettings section.
        Dim webConfig As System.Configuration.Configuration = WebConfigurationManager.OpenWebConfiguration("~")
        Dim appSettings = TryCast(webConfig.GetSection("appSettings"), System.Configuration.AppSettingsSection)
        HttpContext.Current.Session("Secret1") = appSettings.Settings("Secret1").Value
        HttpContext.Current.Session("Secret2") = appSettings.Settings("Secret2").Value
    End Sub

End Class
