Imports Microsoft.VisualBasic
Imports System.Web.Services
Imports System.Web.Services.Protocols


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.Web.Services.WebServiceAttribute([Namespace]:="http://tempuri.org/")> _
Public Class PayUnPayTest
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Fills a PayCPMSTicketRequest from the parameters and passes it to a new
    ''' CPMStoPRIRORIOWebService, returning that response as is. Exceptions are not caught here.
    ''' </summary>
    <WebMethod()> _
    Public Function PayCPMSTicketTest(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As PayCPMSTicketResponse
        Dim service As New CPMStoPRIRORIOWebService
        Dim request As New PayCPMSTicketRequest

        request.TicketNumber = ticketNumber
        request.PaidAmount = Convert.ToDouble(amount)
        request.PaymentDate = paymentDate
        request.ReceiptNumber = receiptNumber
        request.PaymentIdentifier = paymentIdentifier
        Return service.PayCPMSTicket(request)
    End Function

    ''' <summary>
    ''' Takes the same parameters as the pay test and maps them field for field into an
    ''' UnPayCPMSTicketRequest.
    ''' </summary>
    <WebMethod()> _
    Public Function UnPayCPMSTicketTest(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As UnPayCPMSTicketResponse
        Dim service As New CPMStoPRIRORIOWebService
        Dim request As New UnPayCPMSTicketRequest

        request.TicketNumber = ticketNumber
        request.PaidAmount = Convert.ToDouble(amount)
        request.PaymentDate = paymentDate
        request.ReceiptNumber = receiptNumber
        request.PaymentIdentifier = paymentIdentifier
        Return service.UnPayCPMSTicket(request)
    End Function

    ''' <summary>
    ''' Only the ticket number is sent when asking for the status.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPVTStatusTest(ByVal ticketNumber As String) As GetPVTStatusResponse
        Dim service As New CPMStoPRIRORIOWebService
        Dim request As New GetPVTStatusRequest

        request.TicketNumber = ticketNumber
        Return service.GetPVTStatus(request)
    End Function


    ''' <summary>
    ''' Adds kioskID and kioskPayDateTime, both passed through as strings, and calls PayCPMSTicket2
    ''' on the second service class.
    ''' </summary>
    <WebMethod()> _
    Public Function PayCPMSTicketTest2(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String, ByVal kioskID As String, ByVal kioskPayDateTime As String) As PayCPMSTicketResponse
        Dim service As New CPMStoPRIRORIOWebService2
        Dim request As New PayCPMSTicketRequest

        request.TicketNumber = ticketNumber
        request.PaidAmount = Convert.ToDouble(amount)
        request.PaymentDate = paymentDate
        request.ReceiptNumber = receiptNumber
        request.PaymentIdentifier = paymentIdentifier
        request.KioskID = kioskID
        request.KioskPayDateTime = kioskPayDateTime
        Return service.PayCPMSTicket2(request)
    End Function

    ''' <summary>
    ''' Targets UnPayCPMSTicket2 but, unlike PayCPMSTicketTest2, sends no kiosk fields.
    ''' </summary>
    <WebMethod()> _
    Public Function UnPayCPMSTicketTest2(ByVal ticketNumber As String, ByVal amount As Decimal, ByVal paymentDate As DateTime, ByVal receiptNumber As String, ByVal paymentIdentifier As String) As UnPayCPMSTicketResponse
        Dim service As New CPMStoPRIRORIOWebService2
        Dim request As New UnPayCPMSTicketRequest

        request.TicketNumber = ticketNumber
        request.PaidAmount = Convert.ToDouble(amount)
        request.PaymentDate = paymentDate
        request.ReceiptNumber = receiptNumber
        request.PaymentIdentifier = paymentIdentifier
        Return service.UnPayCPMSTicket2(request)
    End Function

End Class
