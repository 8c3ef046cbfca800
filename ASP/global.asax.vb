Imports System.Web
Imports System.Web.Security
Imports System.Configuration
Imports System.IO

Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication

    Dim ExternalWSlogFileName As String
    Dim ExternalWSloggingOn As Boolean
    Dim sSource As String
    Dim sLog As String
    Dim sEvent As String
    Dim sMachine As String

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ReadConfigDetails()

        Application("ExternalWSlogFileName") = ExternalWSlogFileName
        Application("ExternalWSOnlineAppeallogFileName") = ExternalWSlogFileName
        Application("ExternalWSloggingOn") = ExternalWSloggingOn

    End Sub

    Private Sub ReadConfigDetails()
        ExternalWSlogFileName = ""
        ExternalWSloggingOn = False

        Dim oAppReader As New System.Configuration.AppSettingsReader
        Try
            ExternalWSlogFileName = oAppReader.GetValue("ExternalWSlogFileName", GetType(String))

            'Check ExternalWSlogFileName is configured and if so create file if it doesn't exist yet
            If Trim(ExternalWSlogFileName).Length > 0 Then
                Try
                    If Not System.IO.File.Exists(ExternalWSlogFileName) Then
                        ' Close releases the handle Create opens, so later writers can open the
                        ' file.
                        System.IO.File.Create(ExternalWSlogFileName).Close()
                    Else
                        'Does log file need archiving (too big) then delete it if archived ok
                        LogMaintenance()
                    End If
                Catch ex As Exception

                    ' Wrapping in CustomException lets the outer handler tell log-file failures
                    ' apart from settings read failures.
                    Throw New CustomException("Error Creating or Maintaining External Web Service log file. Check that path to log file exists. Exception: " & ex.ToString)

                End Try

                ' These settings are stored only when a log file name is configured.
                Application("logFileName") = oAppReader.GetValue("logFileName", GetType(String))
                Application("ToMail") = oAppReader.GetValue("ToMail", GetType(String))
                Application("FromMail") = oAppReader.GetValue("FromMail", GetType(String))
                Application("FromPwd") = oAppReader.GetValue("FromPwd", GetType(String))
                Application("SMTPSrv") = oAppReader.GetValue("SMTPSrv", GetType(String))
                Application("SMTP_PORT") = oAppReader.GetValue("SMTP_PORT", GetType(String))
                Application("debugOn") = oAppReader.GetValue("debugOn", GetType(String))
            End If

            ' Read even when no log file name is configured; a missing or non-Boolean value falls
            ' to the general catch and leaves logging off.
            ExternalWSloggingOn = oAppReader.GetValue("ExternalWSloggingOn", GetType(Boolean))

        Catch ex As global_asax.CustomException
            ' A failure creating or archiving the log file stops the application's start with its
            ' message, rather than starting with logging off and the mail settings unset.
            Throw
        Catch ex As Exception
            'Do nothing
        Finally
            oAppReader = Nothing
        End Try

    End Sub

    Private Sub LogMaintenance()
        Dim FileInfo As IO.FileInfo
        Dim lngSize As Long
        Dim BytesPerMB As Long = 1048576
        Dim MBSize As Double
        Dim FilePath As String
        Dim sArchiveName As String
        Dim iPos As Integer
        Dim iLen As Integer

        Try

            FileInfo = New IO.FileInfo(ExternalWSlogFileName)
            If FileInfo.Exists Then
                lngSize = FileInfo.Length

                ' Divides by 1048576 bytes per MB, so a file of 8,388,608 bytes gives 8.0 and is
                ' archived.
                MBSize = lngSize / BytesPerMB
                'Check if size is >= 8MB
                If MBSize >= 8 Then
                    'archive the log file
                    'get position of last "\"
                    iPos = ExternalWSlogFileName.LastIndexOf("\")

                    'get length of name minus the path
                    iLen = ExternalWSlogFileName.Length() - 1 - iPos

                    'get just the filename
                    sArchiveName = ExternalWSlogFileName.Substring(iPos + 1, iLen)

                    ' Ticks keep names distinct when archiving twice on one day; e.g.
                    ' "C:\logs\ws.log" becomes "C:\logs\Archived_<long date>_<ticks>_ws.log".
                    sArchiveName = "Archived_" + Date.Now.ToLongDateString() & "_" & Date.Now.Ticks & "_" + sArchiveName

                    'get just the path
                    FilePath = ExternalWSlogFileName.Substring(0, iPos + 1)

                    FilePath = FilePath & sArchiveName
                    File.Move(ExternalWSlogFileName, FilePath)

                    'Delete log file so that it is re-created in the same id position
                    If FileInfo.Exists Then
                        FileInfo.Delete()
                    End If

                End If
            End If

        Catch ex As Exception
            Throw ex
        Finally
            FileInfo = Nothing
        End Try
    End Sub

    Protected Sub Application_BeginRequest(sender As Object, e As EventArgs)

        'Get application name from web.config
        Dim sApp As String = Nothing
        Dim sConnStr As String = Nothing

        sApp = ConfigurationManager.AppSettings.Item("CouncilName")

        sConnStr = torriZa.BO.torriZaSystem.GetConnectionString(sApp)

        If String.IsNullOrEmpty(sConnStr) Then
            ' Connection is not defined so reject the request.
            HttpContext.Current.Response.StatusCode = 404
            ' Ends the response so no later handler runs without a connection string.
            HttpContext.Current.Response.End()
        Else
            HttpContext.Current.Items.Add("_app_", sApp)
            HttpContext.Current.Items.Add("_db_", sConnStr)
        End If

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

        ' Code that runs on application shutdown
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        ' Code that runs when an unhandled error occurs
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' Code that runs when a new session is started
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

        ' Code that runs when a session ends.
        ' Note: The Session_End event is raised only when the sessionstate mode
        ' is set to InProc in the Web.config file. If session mode is set to StateServer 
        ' or SQLServer, the event is not raised.
    End Sub


    ''' <summary>
    ''' Private, so only this class raises it.
    ''' </summary>
    Private Class CustomException
        Inherits Exception
        Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Class
End Namespace
