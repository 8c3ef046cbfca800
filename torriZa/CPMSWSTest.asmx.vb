Imports Microsoft.VisualBasic
Imports System.Web.Services
Imports System.Web.Services.Protocols

''' <summary>
''' Each web method below is a thin test wrapper. It copies plain SOAP parameters into a new request
''' object, calls a new service instance directly and returns that service's response unchanged. It
''' does no catching, logging or checking of its own, so any exception reaches the caller as a SOAP
''' fault.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.Web.Services.WebServiceAttribute([Namespace]:="http://tempuri.org/")> _
Public Class CPMSWSTest
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' TypeID arrives as a string, and CategoryID is stored as VehicleCategory here.
    ''' GetPermitByRegTest takes the same parameters but stores them in CategoryID and TypeID
    ''' instead.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPVTsTest(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal IncludeClosed As Boolean, ByVal LocaleID As String) As GetPVTsResponse
        Dim service As New CPMSPvt
        Dim request As New GetPVTsRequest
        request.Reg = reg
        request.CountryID = CountryID
        request.VehicleCategory = CategoryID
        ' CInt on a string converts through a number and rounds halves to even, so "3" gives 3 and
        ' "2.5" gives 2. An empty or non-numeric TypeID throws InvalidCastException before the
        ' service is called.
        request.Type = CInt(TypeID)
        request.IncludeClosed = IncludeClosed
        request.LocaleID = LocaleID
        Return service.GetPVTs(request)
    End Function

    ''' <summary>
    ''' Only the permit number and locale are sent, with no validation here, so an empty permit
    ''' number reaches GetPermit as given.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPermitTest(ByVal permitNumber As String, ByVal localeId As String) As GetPermitResponse
        Dim service As New CPMSPermits
        Dim request As New GetPermitRequest

        request.PermitNumber = permitNumber
        request.LocaleID = localeId
        Return service.GetPermit(request)
    End Function

    <WebMethod()> _
    Public Function GetPermitByRegTest(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal LocaleID As String) As GetPermitByRegResponse
        Dim service As New CPMSPermits
        Dim request As New GetPermitByRegRequest
        request.Reg = reg
        request.CountryID = CountryID
        request.CategoryID = CategoryID
        ' Same string-to-integer conversion as in GetPVTsTest, with the same rounding and the same
        ' exception on non-numeric text.
        request.TypeID = CInt(TypeID)
        request.LocaleID = LocaleID
        Return service.GetPermitByReg(request)
    End Function
    ''' <summary>
    ''' paymentDate is typed as DateTime, so the SOAP layer must parse it before this body runs. The
    ''' amount stays a Decimal all the way into the request.
    ''' </summary>
    <WebMethod()> _
    Public Function RenewPermitTest(ByVal permitNumber As String, ByVal paymentDate As DateTime, ByVal transactionID As String, ByVal amount As Decimal) As RenewPermitResponse
        Dim service As New CPMSPermits
        Dim request As New RenewPermitRequest
        request.permitNumber = permitNumber
        request.paymentDate = paymentDate
        request.transactionID = transactionID
        request.amount = amount
        Return service.RenewPermit(request)
    End Function
    <WebMethod()> _
    Public Function SearchPVTTest(ByVal ticketNumber As String, ByVal IncludeClosed As Boolean, ByVal locale As String) As SearchPVTResponse
        Dim service As New CPMSPvt
        Dim request As New SearchPVTRequest
        request.TicketNumber = ticketNumber
        request.IncludeClosed = IncludeClosed
        request.Locale = locale
        Return service.SearchPVT(request)
    End Function


    ''' <summary>
    ''' The methods ending in 2 mirror the ones above but use CPMSPvt2 and CPMSPermits2 and their
    ''' methods ending in 2, with the same request types. This one has no access modifier, which in
    ''' a VB class still makes it Public.
    ''' </summary>
    <WebMethod()> _
    Function GetPVTsTest2(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal IncludeClosed As Boolean, ByVal LocaleID As String) As GetPVTsResponse
        Dim service As New CPMSPvt2
        Dim request As New GetPVTsRequest
        request.Reg = reg
        request.CountryID = CountryID
        request.VehicleCategory = CategoryID
        request.Type = CInt(TypeID)
        request.IncludeClosed = IncludeClosed
        request.LocaleID = LocaleID
        Return service.GetPVTs2(request)
    End Function

    <WebMethod()> _
    Public Function GetPermitTest2(ByVal permitNumber As String, ByVal localeId As String) As GetPermitResponse
        Dim service As New CPMSPermits2
        Dim request As New GetPermitRequest

        request.PermitNumber = permitNumber
        request.LocaleID = localeId
        Return service.GetPermit2(request)
    End Function

    <WebMethod()> _
    Public Function GetPermitByRegTest2(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal LocaleID As String) As GetPermitByRegResponse
        Dim service As New CPMSPermits2
        Dim request As New GetPermitByRegRequest
        request.Reg = reg
        request.CountryID = CountryID
        request.CategoryID = CategoryID
        request.TypeID = CInt(TypeID)
        request.LocaleID = LocaleID
        Return service.GetPermitByReg2(request)
    End Function
    ''' <summary>
    ''' Unlike RenewPermitTest, this also fills paymentIdentifier, KioskID and KioskPayDateTime. The
    ''' kiosk time is passed through as a raw string rather than parsed like paymentDate.
    ''' </summary>
    <WebMethod()> _
    Public Function RenewPermitTest2(ByVal permitNumber As String, ByVal paymentDate As DateTime, ByVal transactionID As String, ByVal amount As Decimal, ByVal paymentIdentifier As String, ByVal kioskID As String, ByVal kioskPayDateTime As String) As RenewPermitResponse
        Dim service As New CPMSPermits2
        Dim request As New RenewPermitRequest
        request.permitNumber = permitNumber
        request.paymentDate = paymentDate
        request.transactionID = transactionID
        request.amount = amount
        request.paymentIdentifier = paymentIdentifier
        request.KioskID = kioskID
        request.KioskPayDateTime = kioskPayDateTime
        Return service.RenewPermit2(request)
    End Function
    ''' <summary>
    ''' Builds the same request as SearchPVTTest but sends it to SearchPVT2 on a new CPMSPvt2.
    ''' </summary>
    <WebMethod()> _
    Public Function SearchPVTTest2(ByVal ticketNumber As String, ByVal IncludeClosed As Boolean, ByVal locale As String) As SearchPVTResponse
        Dim service As New CPMSPvt2
        Dim request As New SearchPVTRequest
        request.TicketNumber = ticketNumber
        request.IncludeClosed = IncludeClosed
        request.Locale = locale
        Return service.SearchPVT2(request)
    End Function
End Class
