Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports torriZa.BO

''' <summary>
''' CPMS: a vehicle's PVTs and a PVT by number. Each call is logged to logFileName.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMSPvt
    Inherits LoggableWebService

    <WebMethod()> _
    Public Function GetPVTs(ByVal objRequest As GetPVTsRequest) As GetPVTsResponse
        ' The description covers every field except LocaleID, and IncludeClosed prints as True or
        ' False. A request of Nothing throws while this string is built, before LoggedCall is
        ' entered.
        Return LoggedCall("GetPVTs", "Reg:" & objRequest.Reg & "; CountryID:" & objRequest.CountryID & "; VehicleCategory:" & objRequest.VehicleCategory &
                          "; Type:" & objRequest.Type & "; IncludeClosed:" & objRequest.IncludeClosed, Function() New BO_Ticket().GetPVTs(objRequest))
    End Function

    <WebMethod()> _
    Public Function SearchPVT(ByVal objRequest As SearchPVTRequest) As SearchPVTResponse
        ' A search by number runs BO_Ticket.GetPVTTicketDetails and is logged as "SearchPVT".
        Return LoggedCall("SearchPVT", "TicketNumber:" & objRequest.ticketnumber & "; IncludeClosed:" & objRequest.IncludeClosed,
                          Function() New BO_Ticket().GetPVTTicketDetails(objRequest))
    End Function

End Class

''' <summary>
''' Inheriting CPMSPvt gives this class GetPVTs and SearchPVT as well, and the methods added here
''' only forward to them.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMSPvt2
    Inherits CPMSPvt

    <WebMethod()> _
    Public Function GetPVTs2(ByVal objRequest As GetPVTsRequest) As GetPVTsResponse
        ' Like SearchPVT2 below, this only delegates, so the logging and the result match the
        ' inherited method and the log name has no 2.
        Return GetPVTs(objRequest)
    End Function

    <WebMethod()> _
    Public Function SearchPVT2(ByVal objRequest As SearchPVTRequest) As SearchPVTResponse
        Return SearchPVT(objRequest)
    End Function

End Class
