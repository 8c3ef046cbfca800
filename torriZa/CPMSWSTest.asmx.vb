Imports Microsoft.VisualBasic
Imports System.Web.Services
Imports System.Web.Services.Protocols

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.Web.Services.WebServiceAttribute([Namespace]:="http://tempuri.org/")> _
Public Class CPMSWSTest
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    Public Function GetPVTsTest(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal IncludeClosed As Boolean, ByVal LocaleID As String) As GetPVTsResponse
        Dim test As New CPMSPvt
        Dim td As New GetPVTsRequest
        td.Reg = reg
        td.CountryID = CountryID
        td.VehicleCategory = CategoryID
        td.Type = CInt(TypeID)
        td.IncludeClosed = IncludeClosed
        td.LocaleID = LocaleID
        Return test.GetPVTs(td)
    End Function

    <WebMethod()> _
    Public Function GetPermitTest(ByVal permitNumber As String, ByVal localeId As String) As GetPermitResponse
        Dim test As New CPMSPermits
        Dim td As New GetPermitRequest

        td.PermitNumber = permitNumber
        td.LocaleID = localeId
        Return test.GetPermit(td)
    End Function

    <WebMethod()> _
    Public Function GetPermitByRegTest(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal LocaleID As String) As GetPermitByRegResponse
        Dim test As New CPMSPermits
        Dim td As New GetPermitByRegRequest
        td.Reg = reg
        td.CountryID = CountryID
        td.CategoryID = CategoryID
        td.TypeID = CInt(TypeID)
        td.LocaleID = LocaleID
        Return test.GetPermitByReg(td)
    End Function
    <WebMethod()> _
    Public Function RenewPermitTest(ByVal permitNumber As String, ByVal paymentDate As DateTime, ByVal transactionID As String, ByVal amount As Decimal) As RenewPermitResponse
        Dim test As New CPMSPermits
        Dim td As New RenewPermitRequest
        td.permitNumber = permitNumber
        td.paymentDate = paymentDate
        td.transactionID = transactionID
        td.amount = amount
        Return test.RenewPermit(td)
    End Function
    <WebMethod()> _
    Public Function SearchPVTTest(ByVal ticketNumber As String, ByVal IncludeClosed As Boolean, ByVal locale As String) As SearchPVTResponse
        Dim test As New CPMSPvt
        Dim s As New SearchPVTRequest
        s.TicketNumber = ticketNumber
        s.IncludeClosed = IncludeClosed
        s.Locale = locale
        Return test.SearchPVT(s)
    End Function


    <WebMethod()> _
    Function GetPVTsTest2(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal IncludeClosed As Boolean, ByVal LocaleID As String) As GetPVTsResponse
        Dim test As New CPMSPvt2
        Dim td As New GetPVTsRequest
        td.Reg = reg
        td.CountryID = CountryID
        td.VehicleCategory = CategoryID
        td.Type = CInt(TypeID)
        td.IncludeClosed = IncludeClosed
        td.LocaleID = LocaleID
        Return test.GetPVTs2(td)
    End Function

    <WebMethod()> _
    Public Function GetPermitTest2(ByVal permitNumber As String, ByVal localeId As String) As GetPermitResponse
        Dim test As New CPMSPermits2
        Dim td As New GetPermitRequest

        td.PermitNumber = permitNumber
        td.LocaleID = localeId
        Return test.GetPermit2(td)
    End Function

    <WebMethod()> _
    Public Function GetPermitByRegTest2(ByVal reg As String, ByVal CountryID As Integer, ByVal CategoryID As Integer, ByVal TypeID As String, ByVal LocaleID As String) As GetPermitByRegResponse
        Dim test As New CPMSPermits2
        Dim td As New GetPermitByRegRequest
        td.Reg = reg
        td.CountryID = CountryID
        td.CategoryID = CategoryID
        td.TypeID = CInt(TypeID)
        td.LocaleID = LocaleID
        Return test.GetPermitByReg2(td)
    End Function
    <WebMethod()> _
    Public Function RenewPermitTest2(ByVal permitNumber As String, ByVal paymentDate As DateTime, ByVal transactionID As String, ByVal amount As Decimal, ByVal paymentIdentifier As String, ByVal kioskID As String, ByVal kioskPayDateTime As String) As RenewPermitResponse
        Dim test As New CPMSPermits2
        Dim td As New RenewPermitRequest
        td.permitNumber = permitNumber
        td.paymentDate = paymentDate
        td.transactionID = transactionID
        td.amount = amount
        td.paymentIdentifier = paymentIdentifier
        td.KioskID = kioskID
        td.KioskPayDateTime = kioskPayDateTime
        Return test.RenewPermit2(td)
    End Function
    <WebMethod()> _
    Public Function SearchPVTTest2(ByVal ticketNumber As String, ByVal IncludeClosed As Boolean, ByVal locale As String) As SearchPVTResponse
        Dim test As New CPMSPvt2
        Dim s As New SearchPVTRequest
        s.TicketNumber = ticketNumber
        s.IncludeClosed = IncludeClosed
        s.Locale = locale
        Return test.SearchPVT2(s)
    End Function
End Class
