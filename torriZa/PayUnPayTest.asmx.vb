Imports Microsoft.VisualBasic
Imports System.Web.Services
Imports System.Web.Services.Protocols


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.Web.Services.WebServiceAttribute([Namespace]:="http://tempuri.org/")> _
Public Class PayUnPayTest
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    Public Function PayCPMSTicketTest(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As PayCPMSTicketResponse
        Dim test As New CPMStoPRIRORIOWebService
        Dim test1 As New PayCPMSTicketRequest

        test1.TicketNumber = ticketNumber
        test1.PaidAmount = Convert.ToDouble(amount)
        test1.PaymentDate = paymentDate
        test1.ReceiptNumber = receiptNumber
        test1.PaymentIdentifier = paymentIdentifier
        Return test.PayCPMSTicket(test1)
    End Function

    <WebMethod()> _
    Public Function UnPayCPMSTicketTest(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As UnPayCPMSTicketResponse
        Dim test As New CPMStoPRIRORIOWebService
        Dim test1 As New UnPayCPMSTicketRequest

        test1.TicketNumber = ticketNumber
        test1.PaidAmount = Convert.ToDouble(amount)
        test1.PaymentDate = paymentDate
        test1.ReceiptNumber = receiptNumber
        test1.PaymentIdentifier = paymentIdentifier
        Return test.UnPayCPMSTicket(test1)
    End Function

    <WebMethod()> _
    Public Function GetPVTStatusTest(ByVal ticketNumber As String) As GetPVTStatusResponse
        Dim test As New CPMStoPRIRORIOWebService
        Dim test1 As New GetPVTStatusRequest

        test1.TicketNumber = ticketNumber
        Return test.GetPVTStatus(test1)
    End Function


    <WebMethod()> _
    Public Function PayCPMSTicketTest2(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String, ByVal kioskID As String, ByVal kioskPayDateTime As String) As PayCPMSTicketResponse
        Dim test As New CPMStoPRIRORIOWebService2
        Dim test1 As New PayCPMSTicketRequest

        test1.TicketNumber = ticketNumber
        test1.PaidAmount = Convert.ToDouble(amount)
        test1.PaymentDate = paymentDate
        test1.ReceiptNumber = receiptNumber
        test1.PaymentIdentifier = paymentIdentifier
        test1.KioskID = kioskID
        test1.KioskPayDateTime = kioskPayDateTime
        Return test.PayCPMSTicket2(test1)
    End Function

    <WebMethod()> _
    Public Function UnPayCPMSTicketTest2(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As UnPayCPMSTicketResponse
        Dim test As New CPMStoPRIRORIOWebService2
        Dim test1 As New UnPayCPMSTicketRequest

        test1.TicketNumber = ticketNumber
        test1.PaidAmount = Convert.ToDouble(amount)
        test1.PaymentDate = paymentDate
        test1.ReceiptNumber = receiptNumber
        test1.PaymentIdentifier = paymentIdentifier
        Return test.UnPayCPMSTicket2(test1)
    End Function

End Class
