Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports torriZa.BO
Imports System
Imports System.Data.SqlClient


<System.Web.Services.WebService(Namespace:="http://www.torriZa.com/", Description:="This web service contains the functions for Appeal Not Contensted TMA 2004 operation.")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class AppealNotContestedTMA2004
    Inherits System.Web.Services.WebService

    ' Changes for Apellent Not Contested TMA 2004 Operation

    ''' <summary>
    ''' Receives RequestInfo class object which contains required information to Appeal Not Contensted TMA 2004 for the ticket. 
    ''' In return it will return ResponseInfo class object which will tell whether an operation was successfull, if not it will return ErrorCode and ErrorMessage.
    ''' </summary>
    ''' <param name="objRequest">AppealNotContestedTMA2004RequestInfo class object contains information for the Appeal Not Contensted TMA 2004 operation.</param>
    ''' <returns>AppealNotContestedTMA2004ResponseInfo class object.</returns>
    ''' <remarks>To perform Appeal Not Contensted TMA 2004 operation for the ticket by passing AppealNotContestedTMA2004RequestInfo class object 
    ''' which contains information like intTicketID, intAttendantId, intStageID, dtEventDateTime, strNotes and intReasonID using AppealNotContestedTMA2004 
    ''' web-method. In responce this web-method will return AppealNotContestedTMA2004ResponseInfo class object which has ErrorCode and ErrorMessage properties. 
    ''' ErrorCode property tell whether an operation was successfull i.e.0 and ErrorMessage property tell whether an operation was unsuccessfull.</remarks>
    <WebMethod(Description:="Receives RequestInfo class object which contains required information to Appeal Not Contensted TMA 2004 for the ticket. In return it will return ResponseInfo class object which will tell whether an operation was successfull, if not it will return ErrorCode and ErrorMessage.")> _
    Function AppealNotContestedTMA2004(ByVal objRequest As AppealNotContestedTMA2004RequestInfo) As AppealNotContestedTMA2004ResponseInfo
        Dim objResponse As New AppealNotContestedTMA2004ResponseInfo
        Dim objBOTicket As New torriZa.BO.BO_TicketTMA2004
        With objBOTicket
            .AppealNotContestedTMA2004RequestInfo = objRequest
            Try
                .AppealNotContestedTMA2004()
                objResponse.ErrorCode = objBOTicket.AppealNotContestedTMA2004ResponseInfo.ErrorCode
                objResponse.ErrorMessage = objBOTicket.AppealNotContestedTMA2004ResponseInfo.ErrorMessage
            Catch ex As Exception
                objResponse.ErrorCode = Err.Number
                objResponse.ErrorMessage = ex.Message
            End Try
        End With
        objBOTicket = Nothing
        Return objResponse
    End Function


End Class


'*************************************************************************************************
' Class : 	AppealNotContestedTMA2004RequestInfo
' purpose:	RequestInfo class used in AppealNotContestedTMA2004RequestInfo class to get 
'           RequestInfo object's properties for the Appeal Not Contensted TMA 2004 operation
'*************************************************************************************************
<System.Xml.Serialization.XmlRoot("AppealNotContestedTMA2004RequestInfo")> Public Class AppealNotContestedTMA2004RequestInfo
    Private _intAttendantID As Integer
    Private _intTicketID As Integer
    Private _intStageID As Integer
    Private _dtEventDateTime As Date
    Private _strNotes As String
    Private _intReasonID As Integer

    <System.Xml.Serialization.XmlElement("intAttendantId")> Public Property intAttendantId() As Integer
        Get
            Return Me._intAttendantID
        End Get
        Set(ByVal value As Integer)
            Me._intAttendantID = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("intTicketID")> Public Property intTicketID() As Integer
        Get
            Return Me._intTicketID
        End Get
        Set(ByVal value As Integer)
            Me._intTicketID = value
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

    <System.Xml.Serialization.XmlElement("dtEventDateTime")> Public Property dtEventDateTime() As Date
        Get
            Return Me._dtEventDateTime
        End Get
        Set(ByVal value As Date)
            Me._dtEventDateTime = value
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

    <System.Xml.Serialization.XmlElement("intReasonID")> Public Property intReasonID() As Integer
        Get
            Return Me._intReasonID
        End Get
        Set(ByVal value As Integer)
            Me._intReasonID = value
        End Set
    End Property

End Class
' End Class : 	AppealNotContestedTMA2004RequestInfo

'*************************************************************************************************
' Class : 	AppealNotContestedTMA2004ResponseInfo
' purpose:	Represents the response details that is received from the Appeal Not Contensted TMA 2004 method.
'*************************************************************************************************
<System.Xml.Serialization.XmlRoot("AppealNotContestedTMA2004ResponseInfo")> Public Class AppealNotContestedTMA2004ResponseInfo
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

End Class
' End Class : 	AppealNotContestedTMA2004ResponseInfo
'*************************************************************************************************
