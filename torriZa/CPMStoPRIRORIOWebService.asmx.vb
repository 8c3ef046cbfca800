Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports torriZa.BO

''' <summary>
''' CPMS payments of PVTs: pay, take a payment back, and the PVT's status. Each call is logged to logFileName.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMStoPRIRORIOWebService
    Inherits LoggableWebService

    ''' <summary>
    ''' All three methods create a new BO_Ticket inside their lambda, so no business object is
    ''' shared between calls.
    ''' </summary>
    <WebMethod()> _
    Public Function PayCPMSTicket(ByVal objRequest As PayCPMSTicketRequest) As PayCPMSTicketResponse
        ' PaidAmount and PaymentDate are turned into text with the current culture, and a
        ' PaymentDate left unset in the request prints as DateTime.MinValue. A request of Nothing
        ' throws here, before LoggedCall.
        Return LoggedCall("PayCPMSTicket", "TicketNumber:" & objRequest.TicketNumber & "; PaidAmount:" & objRequest.PaidAmount & "; PaymentDate:" & objRequest.PaymentDate &
                          "; ReceiptNumber:" & objRequest.ReceiptNumber & "; PaymentIdentifier:" & objRequest.PaymentIdentifier & "; KioskID:" & objRequest.KioskID &
                          "; KioskPayDateTime:" & objRequest.KioskPayDateTime, Function() New BO_Ticket().PayCPMSTicket(objRequest))
    End Function

    <WebMethod()> _
    Public Function UnPayCPMSTicket(ByVal objRequest As UnPayCPMSTicketRequest) As UnPayCPMSTicketResponse
        ' PaymentDate and PaymentIdentifier are not logged, so a reversal's log entry shows only
        ' the ticket, the amount and the receipt.
        Return LoggedCall("UnPayCPMSTicket", "TicketNumber:" & objRequest.TicketNumber & "; PaidAmount:" & objRequest.PaidAmount & "; ReceiptNumber:" & objRequest.ReceiptNumber,
                          Function() New BO_Ticket().UnPayCPMSTicket(objRequest))
    End Function

    <WebMethod()> _
    Public Function GetPVTStatus(ByVal objRequest As GetPVTStatusRequest) As GetPVTStatusResponse
        Return LoggedCall("GetPVTStatus", "TicketNumber:" & objRequest.TicketNumber, Function() New BO_Ticket().GetPVTStatus(objRequest))
    End Function

End Class

''' <summary>
''' GetPVTStatus is inherited unchanged, and only pay and reversal get a second name here.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMStoPRIRORIOWebService2
    Inherits CPMStoPRIRORIOWebService

    ''' <summary>
    ''' As PayCPMSTicket; the kiosk (KioskID, KioskPayDateTime) is recorded with the payment.
    ''' </summary>
    <WebMethod()> _
    Public Function PayCPMSTicket2(ByVal objRequest As PayCPMSTicketRequest) As PayCPMSTicketResponse
        ' The same request object is passed on, so the call is logged as "PayCPMSTicket" and
        ' returns whatever that method returns.
        Return PayCPMSTicket(objRequest)
    End Function

    <WebMethod()> _
    Public Function UnPayCPMSTicket2(ByVal objRequest As UnPayCPMSTicketRequest) As UnPayCPMSTicketResponse
        ' This forwards in the same way as PayCPMSTicket2, and the log name is "UnPayCPMSTicket".
        Return UnPayCPMSTicket(objRequest)
    End Function

End Class
