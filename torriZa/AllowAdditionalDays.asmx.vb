' Exposes one SOAP operation that adds days or weeks to a ticket's next stage date by passing the
' request to a ticket business object. Only the business object's error code and message are
' copied into a new response. Exceptions raised while the business object works are caught and
' returned in those same two fields instead of as a SOAP fault.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization

<System.Web.Services.WebService(Namespace:="http://www.parkingservice.example/", Description:="This web service contains the functions to perform the Allow Additional Days action.")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class AllowAdditionalDays
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Receives RequestInfo class object which contains the required information for adding days & weeks to the next stage date. In return it will return ResponseInfo class object which will tell whether an operation was successfull, if not it will return ErrorCode and ErrorMessage.")> _
    Public Function AddAdditionalDays(ByVal objRequest As allowAdditionalDaysRequestInfo) As allowAdditionalDaysResponseInfo
        Dim objresponse As New allowAdditionalDaysResponseInfo
        ' Using disposes the ticket object when the block ends, including after the Catch has
        ' handled an exception. An exception thrown by its constructor is outside the Try and is
        ' not caught here.
        Using ticket As New torriZa.BO.BO_Ticket
            With ticket
                .allowAdditionalDaysRequestInfo = objRequest
                Try
                    .addAdditionalDays()
                    objresponse.ErrorCode = .allowAdditionalDaysResponseInfo.ErrorCode()
                    objresponse.ErrorMessage = .allowAdditionalDaysResponseInfo.ErrorMessage()
                Catch ex As Exception
                    objresponse.ErrorCode = Err.Number
                    objresponse.ErrorMessage = ex.Message
                End Try
            End With
        End Using
        Return objresponse
    End Function

End Class
