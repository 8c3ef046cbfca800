Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports torriZa.BO
Imports System.Xml.Serialization

''' <summary>
''' Same shape as the TMA 2004 response: two string elements that the constructor sets to empty, so
''' both always appear in the XML.
''' </summary>
<XmlRoot("MarkNoticeOfRejectionReadyResponseInfo")>
Public Class MarkNoticeOfRejectionReadyResponseInfo

    Private _ErrorCode As String
    <XmlElement("ErrorCode")>
    Public Property ErrorCode() As String
        Get
            Return _ErrorCode
        End Get
        Set(ByVal Value As String)
            _ErrorCode = Value
        End Set
    End Property

    Private _ErrorMessage As String
    <XmlElement("ErrorMessage")>
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set
    End Property

    Public Sub New()
        ErrorCode = ""
        ErrorMessage = ""
    End Sub

End Class
<System.Web.Services.WebService(Namespace:="http://www.ticketservice.example/", Description:="This web service contains the function to perform Mark notice of Rejection action on selected ticket.")>
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class MarkNoticeOfRejectionReady
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Follows the same flow as MarkNoticeOfAcceptanceReadyTMA2004, but passes the request to a
    ''' BO_Ticket and calls its MarkNoticeOfRejectionReady. An exception becomes ErrorCode from
    ''' Err.Number plus the exception message, rather than a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Receives RequestInfo class object who contains required information to perform Mark notice of Rejection Ready,In return it will send ResponseInfo class object which will tell whether an operation is successfull ,if not it will return errorCode and errorMessage.")>
    Public Function MarkNoticeOfRejectionReady(ByVal objRequest As MarkNoticeOfRejectionReadyRequestInfo) As MarkNoticeOfRejectionReadyResponseInfo
        Dim oResponse As New MarkNoticeOfRejectionReadyResponseInfo
        Dim oTicket As New BO_Ticket
        With oTicket
            .MarkNoticeOfRejectionReadyRequestInfo = objRequest
            Try

                .MarkNoticeOfRejectionReady()
                oResponse.ErrorCode = .MarkNoticeOfRejectionReadyResponseInfo.ErrorCode
                oResponse.ErrorMessage = .MarkNoticeOfRejectionReadyResponseInfo.ErrorMessage

            Catch ex As Exception
                'when the operation failed, return the error code
                oResponse.ErrorCode = Err.Number
                oResponse.ErrorMessage = ex.Message
            End Try
        End With
        oTicket = Nothing
        Return oResponse
    End Function
End Class

''' <summary>
''' Request body with auto-implemented properties and the same element names as the TMA 2004
''' request. Any element the caller leaves out keeps its default: 0, Nothing or DateTime.MinValue.
''' </summary>
<XmlRoot("MarkNoticeOfRejectionReadyRequestInfo")>
Public Class MarkNoticeOfRejectionReadyRequestInfo
    <XmlElement("intTicketID")>
    Public Property intTicketID() As Integer
    <XmlElement("intAttendantID")>
    Public Property intAttendantID() As Integer
    <XmlElement("intReasonId")>
    Public Property intReasonId() As Integer
    <XmlElement("strNotes")>
    Public Property strNotes() As String
    <XmlElement("dtEventDateTime")>
    Public Property dtEventDateTime() As DateTime
    <XmlElement("intStageID")>
    Public Property intStageID() As Integer
End Class
