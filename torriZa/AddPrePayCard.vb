' Exposes one SOAP operation that adds a pre-pay card. It hands the caller's request to a card
' business object and returns that object's response. Control runs in three steps: the request is
' assigned to the business object, its add method runs, and its response is read back. Any
' exception raised in the last two steps becomes an error code and message in the response rather
' than a SOAP fault.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

<WebService(Namespace:="http://www.parkingservice.example/", Description:="This web service contains the function to add new Pre Pay Card.")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class AddPrePayCard
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Receives RequestInfo class object who contains all values need to add new Pre Pay Card,In return it will send ResponseInfo class object which will tell whether an operation is successfull ,if not it will return errorCode and errorMessage.")> _
    Public Function addPrePayCard(ByVal objRequest As addPrePayRequestInfo) As addPrePayResponseInfo
        Dim objResponse As New addPrePayResponseInfo
        Dim objCard As New torriZa.BO.BO_PrePayCard
        With objCard
            .addPrePayRequestInfo = objRequest
            Try
                .AddPrePayCard()
                ' On success the business object's own response object replaces the one created
                ' above, so the fresh response survives only when an exception is raised.
                objResponse = .addPrePayResponseInfo
            Catch ex As Exception
                ' The Catch fills the VB Err object. Its numeric code is converted to text because
                ' ErrorCode is a String.
                objResponse.ErrorCode = Err.Number
                objResponse.ErrorMessage = ex.Message
            End Try
        End With
        objCard = Nothing
        Return objResponse
    End Function

End Class

''' <summary>
''' A new pre-pay card: its number, value and expiry date, and the attendant who adds it.
''' </summary>
<System.Xml.Serialization.XmlRoot("addPrePayRequestInfo")> _
Public Class addPrePayRequestInfo
    Public Property nvCardNumber As String
    Public Property decCardValue As Decimal
    Public Property dtExpiryDate As Date
    Public Property intAttendantID As Integer
End Class

<System.Xml.Serialization.XmlRoot("addPrePayResponseInfo")> _
Public Class addPrePayResponseInfo
    Public Property ErrorCode As String
    Public Property ErrorMessage As String
End Class
