''' <summary>
''' The response trio of the CPMS services: "000" SUCCESS, "111" not found, "002" INTERNAL ERROR.
''' </summary>
Public Class CPMSResponse
    Public Property ResponseCode As String
    Public Property ResponseLevel As String
    Public Property ResponseMessage As String
End Class

<XmlRoot("GetPVTsRequest")> _
Public Class GetPVTsRequest
    Public Property Reg As String
    Public Property CountryID As Integer
    Public Property VehicleCategory As Integer
    ''' <summary>
    ''' Type is a reserved word in Visual Basic, so it is bracketed here, but the XML element is
    ''' still named Type.
    ''' </summary>
    Public Property [Type] As Integer
    ''' <summary>
    ''' An absent element leaves the default False, just as an absent CountryID or VehicleCategory
    ''' leaves 0.
    ''' </summary>
    Public Property IncludeClosed As Boolean
    Public Property LocaleID As String
End Class

<XmlRoot("GetPVTsResponse")> _
Public Class GetPVTsResponse
    Inherits CPMSResponse
    ''' <summary>
    ''' The list is created up front, so PVTs is not Nothing on a new response, and with no PVTs it
    ''' serialises as an empty element.
    ''' </summary>
    Public Property PVTs As New List(Of SearchPVTTicketResponse)
End Class

<XmlRoot("PayCPMSTicketRequest")> _
Public Class PayCPMSTicketRequest
    Public Property TicketNumber As String
    Public Property PaidAmount As Double
    Public Property PaymentDate As DateTime
    Public Property ReceiptNumber As String
    Public Property PaymentIdentifier As String
    Public Property KioskID As String
    ''' <summary>
    ''' This is kept as the text the kiosk sent rather than a DateTime, so it is not parsed here.
    ''' </summary>
    Public Property KioskPayDateTime As String
End Class

''' <summary>
''' A payment kept for reprocessing (OnlineAppeal.save writes it with XmlSerializer).
''' </summary>
<XmlRoot("PayTicketRequest")> _
Public Class PayTicketRequest
    Inherits PayCPMSTicketRequest
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, and declaring the copy constructor
    ''' below removes the implicit one.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' This copies the seven inherited properties one by one. A property added to
    ''' PayCPMSTicketRequest must be copied here too, or the saved payment loses it. A request of
    ''' Nothing throws.
    ''' </summary>
    Public Sub New(ByVal request As PayCPMSTicketRequest)
        TicketNumber = request.TicketNumber
        PaidAmount = request.PaidAmount
        PaymentDate = request.PaymentDate
        ReceiptNumber = request.ReceiptNumber
        PaymentIdentifier = request.PaymentIdentifier
        KioskID = request.KioskID
        KioskPayDateTime = request.KioskPayDateTime
    End Sub
End Class

''' <summary>
''' This type has no kiosk fields, and of its five properties UnPayCPMSTicket logs only
''' TicketNumber, PaidAmount and ReceiptNumber.
''' </summary>
<XmlRoot("UnPayCPMSTicketRequest")> _
Public Class UnPayCPMSTicketRequest
    Public Property TicketNumber As String
    Public Property PaidAmount As Double
    Public Property PaymentDate As DateTime
    Public Property ReceiptNumber As String
    Public Property PaymentIdentifier As String
End Class

<XmlRoot("GetPVTStatusRequest")> _
Public Class GetPVTStatusRequest
    Public Property TicketNumber As String
End Class

<XmlRoot("GetPVTStatusResponse")> _
Public Class GetPVTStatusResponse
    Inherits CPMSResponse
    Public Property TicketNumber As String
    Public Property Amount As Decimal
    Public Property AmountPaid As Decimal
    Public Property Status As String
End Class

''' <summary>
''' Payment and reversal replies reuse the status shape, so a caller reads Amount, AmountPaid and
''' Status the same way for all three.
''' </summary>
<XmlRoot("PayCPMSTicketResponse")> _
Public Class PayCPMSTicketResponse
    Inherits GetPVTStatusResponse
End Class

<XmlRoot("UnPayCPMSTicketResponse")> _
Public Class UnPayCPMSTicketResponse
    Inherits GetPVTStatusResponse
End Class

<XmlRoot("GetPermitRequest")> _
Public Class GetPermitRequest
    Public Property PermitNumber As String
    Public Property LocaleID As String
End Class

<XmlRoot("GetPermitByRegRequest")> _
Public Class GetPermitByRegRequest
    Public Property Reg As String
    Public Property CountryID As Integer
    Public Property CategoryID As Integer
    Public Property TypeID As Integer
    Public Property LocaleID As String
End Class

<XmlRoot("RenewPermitRequest")> _
Public Class RenewPermitRequest
    ''' <summary>
    ''' Property names become the XML element names, so these lower-case ones must be sent exactly
    ''' as spelled, for example permitNumber and not PermitNumber.
    ''' </summary>
    Public Property permitNumber As String
    Public Property paymentDate As DateTime
    Public Property transactionID As String
    Public Property amount As Decimal
    Public Property paymentIdentifier As String
    Public Property KioskID As String
    Public Property KioskPayDateTime As String
End Class

Public Class Permit
    Public Property PermitNumber As String
    Public Property Reg As String
    Public Property PermitType As String
    Public Property StartDate As Date
    Public Property ExpiryDate As Date
    Public Property Status As String
End Class

<XmlRoot("GetPermitResponse")> _
Public Class GetPermitResponse
    Inherits CPMSResponse
    ''' <summary>
    ''' When this is Nothing, XmlSerializer leaves out the Permit element. RenewPermitResponse
    ''' inherits this class, so a renewal returns the permit in the same shape.
    ''' </summary>
    Public Property Permit As Permit
End Class

<XmlRoot("RenewPermitResponse")> _
Public Class RenewPermitResponse
    Inherits GetPermitResponse
End Class

<XmlRoot("GetPermitByRegResponse")> _
Public Class GetPermitByRegResponse
    Inherits CPMSResponse
    ''' <summary>
    ''' The list is created up front like PVTs, so a reply with no permits carries an empty list
    ''' rather than Nothing.
    ''' </summary>
    Public Property Permits As New List(Of Permit)
End Class
