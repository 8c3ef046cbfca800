Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports torriZa.BO
Imports System.Xml.Serialization

''' <summary>
''' Response body returned to SOAP callers. XmlRoot and XmlElement fix the XML names, so renaming
''' the class or its properties does not change the wire format.
''' </summary>
<XmlRoot("MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo")>
Public Class MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo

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
    ''' <summary>
    ''' Starting from empty strings makes both elements appear in the serialized XML even when the
    ''' business object leaves them unset, because XmlSerializer omits elements whose string value
    ''' is Nothing.
    ''' </summary>
    Public Sub New()
        ErrorCode = ""
        ErrorMessage = ""
    End Sub
End Class

''' <summary>
''' Request body deserialized from the SOAP call. The constructor sets nothing, so any element the
''' caller leaves out keeps its default: 0 for the integers, Nothing for strNotes and
''' DateTime.MinValue for dtEventDateTime.
''' </summary>
<XmlRoot("MarkNoticeOfAcceptanceReadyTMA2004RequestInfo")>
Public Class MarkNoticeOfAcceptanceReadyTMA2004RequestInfo

    Private _intTicketID As Integer
    <XmlElement("intTicketID")>
    Public Property intTicketID() As Integer
        Get
            Return _intTicketID
        End Get
        Set(ByVal Value As Integer)
            _intTicketID = Value
        End Set
    End Property
    Private _intAttendantID As Integer
    <XmlElement("intAttendantID")>
    Public Property intAttendantID() As Integer
        Get
            Return _intAttendantID
        End Get
        Set(ByVal Value As Integer)
            _intAttendantID = Value
        End Set
    End Property

    Private _intReasonId As Integer
    <XmlElement("intReasonId")>
    Public Property intReasonId() As Integer
        Get
            Return _intReasonId
        End Get
        Set(ByVal Value As Integer)
            _intReasonId = Value
        End Set
    End Property
    Private _strNotes As String
    <XmlElement("strNotes")>
    Public Property strNotes() As String
        Get
            Return _strNotes
        End Get
        Set(ByVal Value As String)
            _strNotes = Value
        End Set
    End Property
    Private _dtEventDateTime As DateTime
    <XmlElement("dtEventDateTime")>
    Public Property dtEventDateTime() As DateTime
        Get
            Return _dtEventDateTime
        End Get
        Set(ByVal Value As DateTime)
            _dtEventDateTime = Value
        End Set
    End Property

    Private _intStageID As Integer
    <XmlElement("intStageID")>
    Public Property intStageID() As Integer
        Get
            Return _intStageID
        End Get
        Set(ByVal Value As Integer)
            _intStageID = Value
        End Set
    End Property

    Public Sub New()

    End Sub
End Class

<System.Web.Services.WebService(Namespace:="http://www.ticketservice.example/", Description:="This web service contains the function to perform Mark Notice Of Acceptance Ready TMA 2004 action on selected ticket.")>
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class MarkNoticeOfAcceptanceReadyTMA2004
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Hands the request object unchanged to a BO_TicketTMA2004, calls its
    ''' MarkNoticeOfAcceptanceReadyTMA2004, and copies that object's error code and message into a
    ''' new response. Any exception is caught and reported through the same two fields. The caller
    ''' therefore always gets a normal response rather than a SOAP fault, and can tell success from
    ''' failure only by ErrorCode.
    ''' </summary>
    <WebMethod(Description:="Receives RequestInfo class object who contains required information to perform Mark Notice Of Acceptance Ready TMA 2004,In return it will send ResponseInfo class object which will tell whether an operation is successfull ,if not it will return errorCode and errorMessage.")>
    Public Function MarkNoticeOfAcceptanceReadyTMA2004(ByVal objRequest As MarkNoticeOfAcceptanceReadyTMA2004RequestInfo) As MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo
        Dim oResponse As New MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo
        Dim oTicket As New BO_TicketTMA2004
        With oTicket
            .MarkNoticeOfAcceptanceReadyTMA2004RequestInfo = objRequest
            Try

                .MarkNoticeOfAcceptanceReadyTMA2004()
                oResponse.ErrorCode = .MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo.ErrorCode
                oResponse.ErrorMessage = .MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo.ErrorMessage

            Catch ex As Exception
                'when the operation failed, return the error code
                oResponse.ErrorCode = Err.Number
                ' In this path ErrorCode holds the number Err.Number takes from the caught
                ' exception, not a code set by the business object.
                oResponse.ErrorMessage = ex.Message
            End Try
        End With
        oTicket = Nothing
        Return oResponse
    End Function

End Class
