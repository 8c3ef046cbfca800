Imports torriZa.DAL

Namespace BO
''' <summary>
''' Documents held on an object (ticket).
''' </summary>
Public Class BO_Object

    Public Property AddDocumentRequestInfo As New AddDocumentRequestInfo
    Public Property AddDocumentResponseInfo As New AddDocumentResponseInfo

    ''' <summary>
    ''' Stores the document on the ticket and records the operation's event.
    ''' </summary>
    Public Sub AddDocument()
        ' The scalar result is not used. ErrorCode is set only if this call returns without
        ' throwing.
        SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Document]", RequestParameters(AddDocumentRequestInfo))
        AddDocumentResponseInfo.ErrorCode = "000"
    End Sub

End Class

Public Class BO_Operations
    Implements IDisposable

    ''' <summary>
    ''' The operation's paramBlock: &lt;paramBlock&gt;&lt;param name="..." value="..."/&gt;...&lt;/paramBlock&gt;.
    ''' </summary>
    Public Function getXMLFieldByOperationID(ByVal intOperationId As Integer) As String
        ' The procedure's scalar result is returned as the paramBlock XML text.
        Return SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Operations]", {NewParameter("@nvOperation", "getXMLFieldByOperationID"), NewParameter("@intOperationID", intOperationId)})
    End Function

    ''' <summary>
    ''' Nothing is released here; implementing IDisposable lets callers hold the object in a Using
    ''' block.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class

Public Class BO_PrePayCard

    ''' <summary>
    ''' Unlike the response, this is not created here: the caller must assign it before
    ''' AddPrePayCard, as the addPrePayCard web method does.
    ''' </summary>
    Public Property addPrePayRequestInfo As addPrePayRequestInfo
    ''' <summary>
    ''' Created up front so that AddPrePayCard can fill it in and the web method can read it
    ''' afterwards.
    ''' </summary>
    Public Property addPrePayResponseInfo As New addPrePayResponseInfo

    ''' <summary>
    ''' Adds the card; a card number that exists already is refused.
    ''' </summary>
    Public Sub AddPrePayCard()
        ' The procedure answers with a row that carries ErrorCode and ErrorMessage. A repeated
        ' card number, for example, gives "002" and "PRE PAY CARD NUMBER ALREADY EXISTS".
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, "[dbo].[GTKT_SP_PrePayCard]", RequestParameters(addPrePayRequestInfo))
            ' The result of Read is not checked. If there is no row, the column reads throw, and
            ' the web method's Catch fills the response instead.
            oDR.Read()
            addPrePayResponseInfo.ErrorCode = oDR("ErrorCode").ToString()
            addPrePayResponseInfo.ErrorMessage = oDR("ErrorMessage").ToString()
        End Using
    End Sub

End Class

Public Class BO_Permit

    Private Const NoMatchingPermit As String = "NO MATCHING PERMIT FOUND IN SYSTEM"

    Public Function GetPermit(ByVal objRequest As GetPermitRequest) As GetPermitResponse
        ' Only the first row found becomes the response's permit.
        Return PermitResponse(New GetPermitResponse, ReadPermits(NewParameter("@nvOperation", "getPermit"), NewParameter("@nvPermitNumber", objRequest.PermitNumber)))
    End Function

    Public Function GetPermitByReg(ByVal objRequest As GetPermitByRegRequest) As GetPermitByRegResponse
        Dim objResponse As New GetPermitByRegResponse
        ' Every row found is returned, matched on registration, country, category and type.
        objResponse.Permits = ReadPermits(NewParameter("@nvOperation", "getPermitByReg"), NewParameter("@nvRegNumber", objRequest.Reg),
            NewParameter("@intCountryID", objRequest.CountryID), NewParameter("@intCategoryID", objRequest.CategoryID), NewParameter("@intTypeID", objRequest.TypeID))
        If objResponse.Permits.Count = 0 Then
            SetResponse(objResponse, "111", NoMatchingPermit)
        Else
            ' For example, 3 rows give "3 PERMITS FOUND" with ResponseLevel SUCCESS.
            SetResponse(objResponse, "000", objResponse.Permits.Count & " PERMITS FOUND")
        End If
        Return objResponse
    End Function

    ''' <summary>
    ''' Extends the permit by its period, from its expiry date or, once it has lapsed, from the payment
    ''' date, and records the payment.
    ''' </summary>
    Public Function RenewPermit(ByVal objRequest As RenewPermitRequest) As RenewPermitResponse
        ' The procedure answers with the renewed permit's row, which PermitResponse puts in the
        ' response just as it does for GetPermit.
        Return PermitResponse(New RenewPermitResponse, ReadPermits(NewParameter("@nvOperation", "renewPermit"), NewParameter("@nvPermitNumber", objRequest.permitNumber),
            NewParameter("@dtPaymentDate", objRequest.paymentDate), NewParameter("@nvTransactionID", objRequest.transactionID), NewParameter("@decAmount", objRequest.amount),
            NewParameter("@nvPaymentIdentifier", objRequest.paymentIdentifier), NewParameter("@nvKioskID", objRequest.KioskID), NewParameter("@nvKioskPayDateTime", objRequest.KioskPayDateTime)))
    End Function

    ''' <summary>
    ''' The constraint lets GetPermit and RenewPermit share this code, so RenewPermitResponse
    ''' derives from GetPermitResponse. SetResponse fills in the code, level and message.
    ''' </summary>
    Private Function PermitResponse(Of T As GetPermitResponse)(ByVal objResponse As T, ByVal objPermits As List(Of Permit)) As T
        If objPermits.Count = 0 Then
            SetResponse(objResponse, "111", NoMatchingPermit)
        Else
            ' Any rows after the first are ignored.
            objResponse.Permit = objPermits(0)
            SetResponse(objResponse, "000", "SUCCESS")
        End If
        Return objResponse
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, when no row matches; callers test Count.
    ''' </summary>
    Private Function ReadPermits(ByVal ParamArray oParam() As SqlParameter) As List(Of Permit)
        Dim objPermits As New List(Of Permit)
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, "[dbo].[GTKT_SP_Permit]", oParam)
            While oDR.Read()
                ' The text columns go through ToString, so a NULL becomes "". The two dates are
                ' assigned from the raw values.
                objPermits.Add(New Permit With {.PermitNumber = oDR("PermitNumber").ToString(), .Reg = oDR("RegNumber").ToString(), .PermitType = oDR("PermitType").ToString(),
                    .StartDate = oDR("StartDate"), .ExpiryDate = oDR("ExpiryDate"), .Status = oDR("Status").ToString()})
            End While
        End Using
        Return objPermits
    End Function

End Class
End Namespace
