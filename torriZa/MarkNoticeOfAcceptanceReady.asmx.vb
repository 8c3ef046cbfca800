Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports torriZa.BO
Imports System
Imports System.Data.SqlClient

<System.Web.Services.WebService(Namespace:="http://www.torriZa.com/", Description:="This web service contains the function to perform Mark notice of acceptacne action on selected ticket.")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class MarkNoticeOfAcceptanceReady
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Receives RequestInfo class object who contains required information to perform Mark notice of acceptance,
    ''' In return it will send ResponseInfo class object which will tell whether an operation is successfull ,
    ''' if not it will return errorCode and errorMessage.
    ''' </summary>
    ''' <param name="objRequest"></param>
    ''' <returns>
    ''' MarkNoticeOfAcceptanceReadyResponseInfo object
    ''' </returns>
    ''' <remarks>
    ''' To perform mark notice of acceptance action on a tickets, send a MarkNoticeOfAcceptanceReadyRequestInfo 
    ''' object which contain intTicketId, intAttendantID, dtEventDateTime, intReasonId, 
    ''' strNotes, intStageID,  to the MarkNoticeOfAcceptanceReady web method. In responce this web-method will 
    ''' return MarkNoticeOfAcceptanceReadyResponseInfo object which tell whether an operation is successfull 
    ''' by giving ErrorCode or failed by giving ErrorCode and ErrorMessage.
    ''' </remarks>
    <WebMethod(Description:="Receives RequestInfo class object who contains required information to perform Mark notice of acceptance,In return it will send ResponseInfo class object which will tell whether an operation is successfull ,if not it will return errorCode and errorMessage.")> _
    Function MarkNoticeOfAcceptanceReady(ByVal objRequest As MarkNoticeOfAcceptanceReadyRequestInfo) As MarkNoticeOfAcceptanceReadyResponseInfo
        Dim objResponse As New MarkNoticeOfAcceptanceReadyResponseInfo
        Dim objBOTicket As New torriZa.BO.BO_Ticket
        With objBOTicket

            .MarkNoticeOfAcceptanceReadyRequestInfo = objRequest
            Try
                .MarkNoticeOfAcceptanceReady()
                objResponse.ErrorCode = objBOTicket.MarkNoticeOfAcceptanceReadyResponseInfo.ErrorCode
                objResponse.ErrorMessage = objBOTicket.MarkNoticeOfAcceptanceReadyResponseInfo.ErrorMessage
            Catch ex As Exception
                objResponse.ErrorCode = Err.Number
                objResponse.ErrorMessage = ex.Message
            End Try
        End With
        objBOTicket = Nothing
        Return objResponse
    End Function


End Class

''******************************
<System.Xml.Serialization.XmlRoot("MarkNoticeOfAcceptanceReadyResponseInfo")> Public Class MarkNoticeOfAcceptanceReadyResponseInfo

    Dim _ErrorCode As String
    Dim _ErrorMessage As String

    <System.Xml.Serialization.XmlElement("ErrorCode")> Public Property ErrorCode() As String
        Get
            Return Me._ErrorCode
        End Get
        Set(ByVal Value As String)
            Me._ErrorCode = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("ErrorMessage")> Public Property ErrorMessage() As String
        Get
            Return Me._ErrorMessage
        End Get
        Set(ByVal Value As String)
            Me._ErrorMessage = Value
        End Set
    End Property

    Public Sub New()
        ErrorCode = ""
        ErrorMessage = ""
    End Sub
End Class

<System.Xml.Serialization.XmlRoot("MarkNoticeOfAcceptanceReadyRequestInfo")> Public Class MarkNoticeOfAcceptanceReadyRequestInfo

    Private _intTicketID As Integer
    Private _intAttendantID As Integer
    Private _intReasonId As Integer
    Private _strNotes As String
    Private _dtEventDateTime As Date
    Private _intStageID As Integer

    <System.Xml.Serialization.XmlElement("intTicketID")> Public Property intTicketID() As Integer
        Get
            Return Me._intTicketID
        End Get
        Set(ByVal value As Integer)
            Me._intTicketID = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("intAttendantID")> Public Property intAttendantID() As Integer
        Get
            Return Me._intAttendantID
        End Get
        Set(ByVal value As Integer)
            Me._intAttendantID = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("intReasonId")> Public Property intReasonId() As Integer
        Get
            Return Me._intReasonId
        End Get
        Set(ByVal value As Integer)
            Me._intReasonId = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("strNotes")> Public Property strNotes() As String
        Get
            Return Me._strNotes
        End Get
        Set(ByVal value As String)
            Me._strNotes = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("dtEventDateTime")> Public Property dtEventDateTime() As Date
        Get
            Return Me._dtEventDateTime
        End Get
        Set(ByVal value As Date)
            Me._dtEventDateTime = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("intStageID")> Public Property intStageID() As Integer
        Get
            Return Me._intStageID
        End Get
        Set(ByVal value As Integer)
            Me._intStageID = value
        End Set
    End Property


End Class
