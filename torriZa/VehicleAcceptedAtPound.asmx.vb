Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports torriZa.BO
Imports System
Imports System.Data.SqlClient


<System.Web.Services.WebService(Namespace:="http://www.torriZa.com/", Description:="This web service contains the functions to add Witness.")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class VehicleAcceptedAtPound
    Inherits System.Web.Services.WebService

    '' Changes for Add Witness Operation

    ''' <summary>
    ''' Receives RequestInfo class object which contains required information for add Witness Operation on the ticket. 
    ''' In return it will return ResponseInfo class object which will tell whether an operation was successfull, if not it will 
    ''' return ErrorCode and ErrorMessage.
    ''' </summary>
    ''' <param name="objRequest">VehicleAcceptedAtPoundRequestInfo class object contains information for add Witness Operation.</param>
    ''' <returns>VehicleAcceptedAtPoundResponseInfo class object.</returns>
    ''' <remarks>To perform add Witness Operation for the ticket by passing VehicleAcceptedAtPoundRequestInfo class object 
    ''' which contains information like intTicketID, intAttendantId, intStageID, dtEventDateTime, strNotes and intReasonID using 
    ''' VehicleAcceptedAtPound web-method. In responce this web-method will return VehicleAcceptedAtPoundResponseInfo class object 
    ''' which has ErrorCode and ErrorMessage properties. ErrorCode property tell whether an operation was successfull 
    ''' i.e.0 and ErrorMessage property tell whether an operation was unsuccessfull.</remarks>
    <WebMethod(Description:="Receives RequestInfo class object which contains required information for add Witness Operation on the ticket. In return it will return ResponseInfo class object which will tell whether an operation was successfull, if not it will return ErrorCode and ErrorMessage.")> _
    Function VehicleAcceptedAtPound(ByVal objRequest As VehicleAcceptedAtPoundRequestInfo) As VehicleAcceptedAtPoundResponseInfo
        Dim objResponse As New VehicleAcceptedAtPoundResponseInfo
        Dim objBOTicket As New torriZa.BO.BO_Ticket
        With objBOTicket
            .vehicleAcceptedAtPoundRequestInfo = objRequest
            Try
                .VehicleAcceptedAtPound()
                objResponse.ErrorCode = objBOTicket.vehicleAcceptedAtPoundResponseInfo.ErrorCode
                objResponse.ErrorMessage = objBOTicket.vehicleAcceptedAtPoundResponseInfo.ErrorMessage
            Catch ex As Exception
                objResponse.ErrorCode = Err.Number
                objResponse.ErrorMessage = ex.Message
            End Try
        End With
        objBOTicket = Nothing
        Return objResponse
    End Function

End Class

<System.Xml.Serialization.XmlRoot("VehicleAcceptedAtPoundRequestInfo")> Public Class VehicleAcceptedAtPoundRequestInfo
    <System.Xml.Serialization.XmlElement("intTicketID")> Public Property intTicketID() As Integer
    <System.Xml.Serialization.XmlElement("intAttendantId")> Public Property intAttendantId() As Integer
    <System.Xml.Serialization.XmlElement("intStageID")> Public Property intStageID() As Integer
    <System.Xml.Serialization.XmlElement("dtEventDateTime")> Public Property dtEventDateTime() As Date
    <System.Xml.Serialization.XmlElement("strNotes")> Public Property strNotes() As String
    <System.Xml.Serialization.XmlElement("intReasonID")> Public Property intReasonID() As Integer
End Class

<System.Xml.Serialization.XmlRoot("VehicleAcceptedAtPoundResponseInfo")> Public Class VehicleAcceptedAtPoundResponseInfo
    <System.Xml.Serialization.XmlElement("ErrorCode")> Public Property ErrorCode() As String
    <System.Xml.Serialization.XmlElement("ErrorMessage")> Public Property ErrorMessage() As String
End Class
