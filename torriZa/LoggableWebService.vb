Imports System.Web.Services
Imports System.Web
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Xml.Serialization


''' <summary>
''' Collects the log lines for a call in logString, then appends them all to logFileName in one
''' write. If a failure was recorded, the same text is emailed before the file write.
''' </summary>
Public Class LoggableWebService
    Inherits System.Web.Services.WebService
    Implements IErrorHandler

    Private writeTimestamp As Boolean = True
    ''' <summary>
    ''' Set only by ProcessError and read by writeLogMessage to decide whether to email.
    ''' </summary>
    Private serviceFailure As Boolean = False
    Public logFileName As String
    Private tw As IO.TextWriter
    ''' <summary>
    ''' Starts as Nothing, which VB concatenation treats as empty. The first entry therefore begins
    ''' with " : ", and each later entry follows the previous CRLF.
    ''' </summary>
    Private logString As String = Nothing
    Private ToMail As String
    Private FromMail As String
    Private SMTPSrv As String
    Private FromPwd As String
    Private useSMTP As Boolean = True
    Private SMTP_PORT As Integer
    Private CouncilName As String
    ''' <summary>
    ''' Reads every setting from application state when the service object is built. A missing
    ''' SMTP_PORT key yields Nothing, which converts to port 0.
    ''' </summary>
    Public Sub New()
        logFileName = Application.Get("logFileName")
        ToMail = Application.Get("ToMail")
        FromMail = Application.Get("FromMail")
        FromPwd = Application.Get("FromPwd")
        SMTPSrv = Application.Get("SMTPSrv")
        SMTP_PORT = Application.Get("SMTP_PORT")
    End Sub
    Protected Sub writeLogMessage()
        ' The email goes out before the file write, so a SendEmail failure, which its Catch adds
        ' to logString, is still included in the text written below.
        If serviceFailure Then SendEmail(ToMail, "Web service call failed", logString)
        tw = New IO.StreamWriter(logFileName, True)

        ' Wrap another writer around the StreamWriter object.
        tw = IO.TextWriter.Synchronized(tw)

        tw.WriteLine(logString)

        tw.Close()
        tw = Nothing

    End Sub

    ''' <summary>
    ''' A non-null exception takes precedence over reason, and its full ToString text, including the
    ''' stack trace, is logged. Setting serviceFailure makes the next writeLogMessage email the log.
    ''' </summary>
    Sub ProcessError(ByVal serviceName As String, Optional ByVal exception As System.Exception = Nothing, Optional ByVal reason As String = Nothing) Implements IErrorHandler.ProcessError
        Dim errorString As String
        Dim ex As String

        If exception IsNot Nothing Then
            ex = exception.ToString()
        Else
            ex = reason
        End If

        errorString = "The call to the " & serviceName & " service has failed: " & ex
        BuildLogString(errorString, writeTimestamp)

        serviceFailure = True
    End Sub

    Sub BuildLogString(ByVal message As String) Implements IErrorHandler.BuildLogString
        BuildLogString(message, writeTimestamp)
    End Sub

    Private Sub BuildLogString(ByVal message As String, ByVal withTimeStamp As Boolean) Implements IErrorHandler.BuildLogString
        Try
            If withTimeStamp Then
                ' Uses the current culture's short date and time formats. For example, message M
                ' becomes " : ", then the date, a space, the time, three spaces and M, followed by
                ' CRLF.
                logString = logString + " : " + System.DateTime.Now.ToShortDateString & " " & System.DateTime.Now.ToShortTimeString & "   " & message + vbCrLf
            Else
                logString = logString + " : " + message + vbCrLf
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs one call of a web method whose response has ResponseCode, ResponseLevel and ResponseMessage:
    ''' logs the request and the response, and when the call fails processes the error and answers "002".
    ''' </summary>
    Protected Function LoggedCall(Of T As New)(ByVal serviceName As String, ByVal request As String, ByVal serviceCall As Func(Of T)) As T
        ' Declared As Object so ResponseCode, ResponseLevel and ResponseMessage are late-bound and
        ' T needs no shared interface. A T lacking them throws MissingMemberException at runtime,
        ' and in the final log line below that happens outside the Try.
        Dim objResponse As Object
        BuildLogString(serviceName & " invoked: " & request)
        Try
            objResponse = serviceCall()
        Catch ex As System.Exception
            ProcessError(serviceName, ex)
            ' A fresh T from the New constraint replaces the missing response, so the caller
            ' receives an object rather than the exception, marked with code "002".
            objResponse = New T
            objResponse.ResponseCode = "002"
            objResponse.ResponseLevel = "ERROR"
            objResponse.ResponseMessage = "INTERNAL ERROR"
        End Try
        BuildLogString("ResponseCode:" & objResponse.ResponseCode & " ResponseLevel:" & objResponse.ResponseLevel & " ResponseMessage:" & objResponse.ResponseMessage)
        writeLogMessage()
        Return objResponse
    End Function

    Private Sub SendEmail(ByVal sendTo As String, ByVal subjectLine As String, ByVal messageBody As String)
        Try
            ' A missing ToMail setting leaves sendTo as Nothing, so Length throws and the Catch
            ' records the error in the log instead of mailing.
            If useSMTP AndAlso sendTo.Length > 0 Then
                Dim mailMsg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage(FromMail, sendTo)
                With mailMsg
                    .Subject = subjectLine
                    .Body = messageBody
                End With
                Dim smtp As SmtpClient
                smtp = New SmtpClient(SMTPSrv)
                smtp.Port = SMTP_PORT
                ' The sender address doubles as the SMTP user name, paired with FromPwd.
                smtp.Credentials = New NetworkCredential(FromMail, FromPwd)
                smtp.Send(mailMsg)
                mailMsg = Nothing
            End If
        Catch ex As System.Exception
            BuildLogString("SendEmail Exception " & ex.ToString, writeTimestamp)
        End Try
    End Sub
End Class
