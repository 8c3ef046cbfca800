' Exposes one SOAP operation that moves a PVT from its removal stage to another stage. It passes a
' large request record to a ticket business object, then copies that object's error code and
' message into its own response. Any exception is turned into those same two fields. The request
' and response classes fix every XML element name with XmlElement, so renaming a property does not
' change the wire contract.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Web.Services.WebService

<System.Web.Services.WebService(Namespace:="http://www.parkingservice.example/", Description:="Web service to update PVT Removal Stage")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ChangePVTRemovalStage
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Web service used to move pvt removal stage to any other removal stage.")> _
    Public Function bn(ByVal objRequest As ChangePVTRemovalStageRequestInfo) As ChangePVTRemovalStageResponseInfo
        Dim objResponse As New ChangePVTRemovalStageResponseInfo
        Dim objTicket As New torriZa.BO.BO_Ticket
        With objTicket
            .changePVTRemovalStageRequest = objRequest
            Try
                .ChangePVTRemovalStage()
                objResponse.ErrorCode = .changePVTRemovalStageResponse.ErrorCode
                objResponse.ErrorMessage = .changePVTRemovalStageResponse.ErrorMessage
            Catch ex As Exception
                objResponse.ErrorCode = Err.Number
                objResponse.ErrorMessage = ex.Message
            End Try
        End With
        objTicket = Nothing
        Return objResponse
    End Function

End Class

<XmlRoot("ChangePVTRemovalStageResponseInfo")> _
Public Class ChangePVTRemovalStageResponseInfo
    ''' <summary>
    ''' Both fields start as empty strings, so an unset response still serialises empty ErrorCode
    ''' and ErrorMessage elements instead of leaving them out.
    ''' </summary>
    <XmlElement("ErrorCode")> _
    Public Property ErrorCode() As String = ""
    <XmlElement("ErrorMessage")> _
    Public Property ErrorMessage() As String = ""
    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create the object when reading
    ''' or writing XML.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

<XmlRoot("ChangePVTRemovalStageRequestInfo")> _
Public Class ChangePVTRemovalStageRequestInfo

    ''' <summary>
    ''' Value-type fields missing from the incoming XML keep their defaults: 0 for the integers,
    ''' False for bitPayment and Date.MinValue for dtPoundChargeDate.
    ''' </summary>
    <XmlElement("dtPoundChargeDate")> _
    Public Property dtPoundChargeDate() As Date
    <XmlElement("intRVID")> _
    Public Property intRVID() As Integer
    <XmlElement("sActionToTake")> _
    Public Property sActionToTake() As String
    <XmlElement("intPoundID")> _
    Public Property intPoundID() As Integer
    <XmlElement("nvBayNumber")> _
    Public Property nvBayNumber() As String
    <XmlElement("intNewRemovalStageID")> _
    Public Property intNewRemovalStageID() As Integer
    <XmlElement("intObjectID")> _
    Public Property intObjectID() As Integer
    <XmlElement("intAttendantID")> _
    Public Property intAttendantID() As Integer
    <XmlElement("strNotes")> _
    Public Property strNotes() As String
    <XmlElement("intStageID")> _
    Public Property intStageID() As Integer
    <XmlElement("intReasonID")> _
    Public Property intReasonID() As Integer
    <XmlElement("strStatus")> _
    Public Property strStatus() As String
    <XmlElement("strDescCol")> _
    Public Property strDescCol() As String
    <XmlElement("bitPayment")> _
    Public Property bitPayment() As Boolean
    <XmlElement("intEventDescID")> _
    Public Property intEventDescID() As Integer
    <XmlElement("intEventTypeID")> _
    Public Property intEventTypeID() As Integer
    <XmlElement("intOperationID")> _
    Public Property intOperationID() As Integer
    <XmlElement("nvLocaleID")> _
    Public Property nvLocaleID() As String
    Public Sub New()

    End Sub

End Class
