Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports torriZa.BO

''' <summary>
''' CPMS permits: a permit by number, a vehicle's permits, and renewal. Each call is logged to logFileName.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMSPermits
    Inherits LoggableWebService

    ''' <summary>
    ''' The description is built before LoggedCall is entered, so a request of Nothing throws a
    ''' NullReferenceException here. A PermitNumber of Nothing adds nothing and leaves just
    ''' "PermitNumber:". The lambda delays creating BO_Permit until LoggedCall invokes it.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPermit(ByVal objRequest As GetPermitRequest) As GetPermitResponse
        Return LoggedCall("GetPermit", "PermitNumber:" & objRequest.PermitNumber, Function() New BO_Permit().GetPermit(objRequest))
    End Function

    <WebMethod()> _
    Public Function GetPermitByReg(ByVal objRequest As GetPermitByRegRequest) As GetPermitByRegResponse
        ' LocaleID is not part of the description. Integer fields print as digits, so a request
        ' with Reg "AB12", CountryID 1 and the rest unset is logged as "Reg:AB12; CountryID:1;
        ' CategoryID:0; TypeID:0".
        Return LoggedCall("GetPermitByReg", "Reg:" & objRequest.Reg & "; CountryID:" & objRequest.CountryID & "; CategoryID:" & objRequest.CategoryID &
                          "; TypeID:" & objRequest.TypeID, Function() New BO_Permit().GetPermitByReg(objRequest))
    End Function

    <WebMethod()> _
    Public Function RenewPermit(ByVal objRequest As RenewPermitRequest) As RenewPermitResponse
        ' The & operator turns paymentDate and amount into text using the current culture's
        ' format.
        Return LoggedCall("RenewPermit", "PermitNumber:" & objRequest.permitNumber & "; PaymentDate:" & objRequest.paymentDate & "; TransactionID:" & objRequest.transactionID &
                          "; Amount:" & objRequest.amount & "; PaymentIdentifier:" & objRequest.paymentIdentifier & "; KioskID:" & objRequest.KioskID &
                          "; KioskPayDateTime:" & objRequest.KioskPayDateTime, Function() New BO_Permit().RenewPermit(objRequest))
    End Function

End Class

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CPMSPermits2
    Inherits CPMSPermits

    <WebMethod()> _
    Public Function GetPermit2(ByVal objRequest As GetPermitRequest) As GetPermitResponse
        ' This only delegates to the inherited method, so the call is logged under "GetPermit",
        ' not "GetPermit2". The other methods of this class do the same with their own base
        ' method.
        Return GetPermit(objRequest)
    End Function

    <WebMethod()> _
    Public Function GetPermitByReg2(ByVal objRequest As GetPermitByRegRequest) As GetPermitByRegResponse
        Return GetPermitByReg(objRequest)
    End Function

    ''' <summary>
    ''' As RenewPermit; the payment identifier and the kiosk are recorded with the payment.
    ''' </summary>
    <WebMethod()> _
    Public Function RenewPermit2(ByVal objRequest As RenewPermitRequest) As RenewPermitResponse
        ' The request is passed on unchanged, so the log entry and the result are those of
        ' RenewPermit.
        Return RenewPermit(objRequest)
    End Function

End Class
