Imports torriZa.DAL

Namespace BO
''' <summary>
''' The ticket (PVT): its details for the online appeal and CPMS services, the appellant's contact,
''' payments, and the actions carried out on it. Every action goes through BO_Case.ConfigurableCase,
''' which checks that the ticket is still at the stage the caller saw ("100") and that the operation is
''' allowed there ("001"), records the event and moves the ticket on as the operation says.
''' </summary>
Public Class BO_Ticket
    Implements IDisposable

    ''' <summary>
    ''' These operation IDs tell BO_Case which configured operation to run. The tests look for 26 in
    ''' ticketevent.OperationID after additional days.
    ''' </summary>
    Private Const MarkNoticeOfAcceptanceReadyOperation As Integer = 21
    Private Const MarkNoticeOfRejectionReadyOperation As Integer = 22
    Private Const VehicleAcceptedAtPoundOperation As Integer = 23
    Private Const AllowAdditionalDaysOperation As Integer = 26
    Private Const TicketProcedure As String = "[dbo].[GTKT_SP_Ticket]"

    ''' <summary>
    ''' Created with the object for AddContact. The properties that follow stay Nothing until the
    ''' caller sets a request or an action sets its response.
    ''' </summary>
    Public Property AddContactRequestInfo As New AddContactRequestInfo
    Public Property AddContactResponseInfo As New AddContactResponseInfo
    ''' <summary>
    ''' Each request must be assigned before its action is called, and each response is replaced by
    ''' the result of that action.
    ''' </summary>
    Public Property allowAdditionalDaysRequestInfo As allowAdditionalDaysRequestInfo
    Public Property allowAdditionalDaysResponseInfo As configurableActionResponseInfo
    Public Property changePVTRemovalStageRequest As ChangePVTRemovalStageRequestInfo
    Public Property changePVTRemovalStageResponse As configurableActionResponseInfo
    Public Property MarkNoticeOfAcceptanceReadyRequestInfo As MarkNoticeOfAcceptanceReadyRequestInfo
    Public Property MarkNoticeOfAcceptanceReadyResponseInfo As configurableActionResponseInfo
    Public Property MarkNoticeOfRejectionReadyRequestInfo As MarkNoticeOfRejectionReadyRequestInfo
    Public Property MarkNoticeOfRejectionReadyResponseInfo As configurableActionResponseInfo
    Public Property vehicleAcceptedAtPoundRequestInfo As VehicleAcceptedAtPoundRequestInfo
    Public Property vehicleAcceptedAtPoundResponseInfo As configurableActionResponseInfo

    ''' <summary>
    ''' The ticket with that number (and registration, when given); a closed one only when IncludeClosed.
    ''' </summary>
    Public Function GetPVTTicketDetails(ByVal objRequest As SearchPVTTicketRequest) As SearchPVTTicketResponse
        ' A missing ticket number is sent as "". A missing or empty registration is sent as NULL,
        ' so those two cases reach the procedure the same way. The operation name is the same one
        ' GetPVTs uses.
        Dim oParam() As SqlParameter = {NewParameter("@nvOperation", "getPVTs"), NewParameter("@nvTicketNumber", If(objRequest.ticketnumber, "")),
            NewParameter("@nvRegNumber", If(String.IsNullOrEmpty(objRequest.regNumber), Nothing, objRequest.regNumber)),
            NewParameter("@bitIncludeClosed", objRequest.IncludeClosed)}
        Dim objResponse As New SearchPVTTicketResponse
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, TicketProcedure, oParam)
            ' Only the first matching row is used.
            If oDR.Read() Then
                ' ReadPVT's object replaces the one created above; the created object is returned
                ' only when there is no row.
                objResponse = ReadPVT(oDR)
                SetResponse(objResponse, "000", "TICKET FOUND")
            Else
                SetResponse(objResponse, "111", NoMatchingTicket)
            End If
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' The open PVTs of the vehicle (registration, country, category and type), the closed ones too when IncludeClosed.
    ''' </summary>
    Public Function GetPVTs(ByVal objRequest As GetPVTsRequest) As GetPVTsResponse
        ' A missing Reg is sent as "". The IDs and IncludeClosed are sent as they are.
        Dim oParam() As SqlParameter = {NewParameter("@nvOperation", "getPVTs"), NewParameter("@nvRegNumber", If(objRequest.Reg, "")),
            NewParameter("@intCountryID", objRequest.CountryID), NewParameter("@intVehicleCategory", objRequest.VehicleCategory),
            NewParameter("@intType", objRequest.Type), NewParameter("@bitIncludeClosed", objRequest.IncludeClosed)}
        Dim objResponse As New GetPVTsResponse
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, TicketProcedure, oParam)
            While oDR.Read()
                ' Each row becomes a SearchPVTTicketResponse. The per-item objects get no response
                ' code; only the outer response does.
                objResponse.PVTs.Add(ReadPVT(oDR))
            End While
        End Using
        If objResponse.PVTs.Count = 0 Then
            SetResponse(objResponse, "111", NoMatchingTicket)
        Else
            ' For example, 2 rows give "2 PVTS FOUND".
            SetResponse(objResponse, "000", objResponse.PVTs.Count & " PVTS FOUND")
        End If
        Return objResponse
    End Function

    ''' <summary>
    ''' Reads the current row by column name. Text columns become "" when NULL, and the two dates
    ''' are left at the type's default when NULL.
    ''' </summary>
    Private Shared Function ReadPVT(ByVal oDR As SqlDataReader) As SearchPVTTicketResponse
        Dim objPVT As New SearchPVTTicketResponse
        objPVT.regNumber = oDR("regNumber").ToString()
        objPVT.ticketnumber = oDR("ticketnumber").ToString()
        objPVT.amount = oDR("amount").ToString()
        objPVT.location = oDR("location").ToString()
        If Not IsDBNull(oDR("issueDate")) Then objPVT.issueDate = oDR("issueDate")
        objPVT.offencedesc = oDR("offencedesc").ToString()
        objPVT.stage = oDR("stage").ToString()
        objPVT.message = oDR("message").ToString()
        If Not IsDBNull(oDR("FixedChargeNoticeDate")) Then objPVT.FixedChargeNoticeDate = oDR("FixedChargeNoticeDate")
        Return objPVT
    End Function

    ''' <summary>
    ''' Returns the IDs an appeal needs for the ticket. When there is no row they keep their
    ''' defaults and the code is "111".
    ''' </summary>
    Public Function getTicketDetailsForAppeal(ByVal ticketnumber As String) As Appeal
        Dim objAppeal As New Appeal
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, TicketProcedure, {NewParameter("@nvOperation", "getTicketDetailsForAppeal"), NewParameter("@nvTicketNumber", ticketnumber)})
            If oDR.Read() Then
                ' These columns use int_ names, unlike the PVT columns, and are assigned without a
                ' NULL check.
                objAppeal.intTicketID = oDR("int_TicketID")
                objAppeal.intAttendantId = oDR("int_AttendantID")
                objAppeal.intStageID = oDR("int_StageID")
                objAppeal.intContactID = oDR("int_ContactID")
                objAppeal.intOrganisationId = oDR("int_OrganisationID")
                SetResponse(objAppeal, "000", "TICKET FOUND")
            Else
                SetResponse(objAppeal, "111", NoMatchingTicket)
            End If
        End Using
        Return objAppeal
    End Function

    Public Function getPhotographsforAppeal(ByVal objRequest As GetPhotographRequest) As GetPhotographResponse
        Dim objResponse As New GetPhotographResponse
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, TicketProcedure, {NewParameter("@nvOperation", "getPhotographs"), NewParameter("@nvTicketNumber", objRequest.ticketnumber)})
            While oDR.Read()
                objResponse.photographs.Add(New documents With {.name = oDR("name").ToString(), .type = oDR("type").ToString(), .content = oDR("content").ToString()})
            End While
        End Using
        ' This is always "000", even with no photographs, unlike GetPVTs, which answers "111" when
        ' nothing is found.
        SetResponse(objResponse, "000", objResponse.photographs.Count & " PHOTOGRAPHS FOUND")
        Return objResponse
    End Function

    ''' <summary>
    ''' Stores the appellant's contact and links it to the ticket: it replaces the ticket's contact when
    ''' intContactId is set, else it is added.
    ''' </summary>
    Public Sub AddContact()
        ' Only SqlException is caught here; any other exception reaches the caller.
        Try
            SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Contact]", RequestParameters(AddContactRequestInfo))
            AddContactResponseInfo.ErrorCode = "000"
            AddContactResponseInfo.ErrorMessage = "ContactAdded"
        Catch ex As SqlException
            ' The SQL Server error number becomes the string ErrorCode, and the message is that of
            ' the first error.
            AddContactResponseInfo.ErrorCode = ex.Number
            AddContactResponseInfo.ErrorMessage = ex.Errors(0).Message
        End Try
    End Sub

    ''' <summary>
    ''' Each wrapper passes its operation ID and request to the late-bound ConfigurableAction, then
    ''' stores the result as its response.
    ''' </summary>
    Public Sub MarkNoticeOfAcceptanceReady()
        MarkNoticeOfAcceptanceReadyResponseInfo = ConfigurableAction(MarkNoticeOfAcceptanceReadyOperation, MarkNoticeOfAcceptanceReadyRequestInfo)
    End Sub

    Public Sub MarkNoticeOfRejectionReady()
        MarkNoticeOfRejectionReadyResponseInfo = ConfigurableAction(MarkNoticeOfRejectionReadyOperation, MarkNoticeOfRejectionReadyRequestInfo)
    End Sub

    Public Sub VehicleAcceptedAtPound()
        vehicleAcceptedAtPoundResponseInfo = ConfigurableAction(VehicleAcceptedAtPoundOperation, vehicleAcceptedAtPoundRequestInfo)
    End Sub

    ''' <summary>
    ''' Moves the ticket's next stage date on by intNoOfDays days, with the event.
    ''' </summary>
    Public Sub addAdditionalDays()
        Dim r As allowAdditionalDaysRequestInfo = allowAdditionalDaysRequestInfo
        ' The field names differ from the other requests (ntxtNotes becomes strNotes,
        ' intAssignedTo becomes intUserAssignedTo), so the case request is built here by hand.
        ' intNoOfDays is used only in the second step.
        allowAdditionalDaysResponseInfo = ConfigurableAction(New ConfigurableCaseRequestInfo With {.intOperationId = AllowAdditionalDaysOperation,
            .intTicketID = r.intTicketID, .intAttendantId = r.intAttendantID, .intStageID = r.intStageID, .dtEventDateTime = r.dtEventDateTime,
            .strNotes = r.ntxtNotes, .intReasonID = r.intReasonID, .intUserAssignedTo = r.intAssignedTo, .nvLocaleID = r.nvLocaleID})
        ' The date moves only once the case has accepted and recorded the action. On "100" or
        ' "001" the ticket keeps its date.
        If allowAdditionalDaysResponseInfo.ErrorCode = "000" Then
            ' The tests send 14 days.
            SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, TicketProcedure, {NewParameter("@nvOperation", "addAdditionalDays"),
                NewParameter("@intTicketID", r.intTicketID), NewParameter("@intNoOfDays", r.intNoOfDays)})
        End If
    End Sub

    ''' <summary>
    ''' Records the event the request describes on the ticket (intObjectID) and moves it to the new removal stage.
    ''' </summary>
    Public Sub ChangePVTRemovalStage()
        ' Here the ticket comes from intObjectID and the operation from the request, not from a
        ' constant. The event time is the server's clock, not a time in the request.
        Dim r As ChangePVTRemovalStageRequestInfo = changePVTRemovalStageRequest
        changePVTRemovalStageResponse = ConfigurableAction(New ConfigurableCaseRequestInfo With {.intOperationId = r.intOperationID,
            .intTicketID = r.intObjectID, .intAttendantId = r.intAttendantID, .intStageID = r.intStageID, .dtEventDateTime = Date.Now,
            .strNotes = r.strNotes, .intReasonID = r.intReasonID, .nvStatus = r.strStatus, .nvDesc = r.strDescCol,
            .intEventTypeID = r.intEventTypeID, .intEventDescID = r.intEventDescID, .bitPayment = r.bitPayment, .nvLocaleID = r.nvLocaleID})
        ' The removal stage, pound, bay, RV and pound charge date are written only after the case
        ' accepts. In the tests, this gives ticket 17 the values 2/3/B7.
        If changePVTRemovalStageResponse.ErrorCode = "000" Then
            SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, TicketProcedure, {NewParameter("@nvOperation", "changePVTRemovalStage"),
                NewParameter("@intTicketID", r.intObjectID), NewParameter("@intRemovalStageID", r.intNewRemovalStageID), NewParameter("@intPoundID", r.intPoundID),
                NewParameter("@nvBayNumber", r.nvBayNumber), NewParameter("@intRVID", r.intRVID), NewParameter("@dtPoundChargeDate", r.dtPoundChargeDate)})
        End If
    End Sub

    ''' <summary>
    ''' A configured action whose request carries intTicketID, intAttendantID, intStageID, dtEventDateTime,
    ''' strNotes and intReasonID; the event and next stage are the operation's own.
    ''' </summary>
    Protected Function ConfigurableAction(ByVal intOperationID As Integer, ByVal objRequest As Object) As configurableActionResponseInfo
        ' The request's properties are read by late binding, so any request class with properties
        ' of these names can be used. A missing property fails at run time.
        Return ConfigurableAction(New ConfigurableCaseRequestInfo With {.intOperationId = intOperationID, .intTicketID = objRequest.intTicketID,
            .intAttendantId = objRequest.intAttendantID, .intStageID = objRequest.intStageID, .dtEventDateTime = objRequest.dtEventDateTime,
            .strNotes = objRequest.strNotes, .intReasonID = objRequest.intReasonID})
    End Function

    ''' <summary>
    ''' The response is created here and handed to BO_Case, which fills it in. It is returned after
    ''' Using has disposed the case.
    ''' </summary>
    Protected Function ConfigurableAction(ByVal objCaseRequest As ConfigurableCaseRequestInfo) As configurableActionResponseInfo
        Dim objResponse As New configurableActionResponseInfo
        Using objCase As New BO_Case
            objCase.ConfigurableCaseRequestInfo = objCaseRequest
            objCase.ConfigurableCaseResponseInfo = objResponse
            objCase.ConfigurableCase()
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' Records the payment under its receipt number; the PVT is paid (closed) once its payments reach its
    ''' amount. An unknown or closed PVT answers "111".
    ''' </summary>
    Public Function PayCPMSTicket(ByVal objRequest As PayCPMSTicketRequest) As PayCPMSTicketResponse
        ' PaidAmount is converted with CDec. PVTStatus adds the operation and ticket number and
        ' reads back the PVT's amounts and status.
        Return PVTStatus(New PayCPMSTicketResponse, "payTicket", objRequest.TicketNumber, NewParameter("@decAmount", CDec(objRequest.PaidAmount)),
            NewParameter("@dtPaymentDate", objRequest.PaymentDate), NewParameter("@nvReceiptNumber", objRequest.ReceiptNumber),
            NewParameter("@nvPaymentIdentifier", objRequest.PaymentIdentifier), NewParameter("@nvKioskID", objRequest.KioskID),
            NewParameter("@nvKioskPayDateTime", objRequest.KioskPayDateTime))
    End Function

    ''' <summary>
    ''' Takes back the payment with that receipt number and opens the PVT again; "111" when there is none.
    ''' </summary>
    Public Function UnPayCPMSTicket(ByVal objRequest As UnPayCPMSTicketRequest) As UnPayCPMSTicketResponse
        ' The payment to take back is identified only by its receipt number.
        Return PVTStatus(New UnPayCPMSTicketResponse, "unpayTicket", objRequest.TicketNumber, NewParameter("@nvReceiptNumber", objRequest.ReceiptNumber))
    End Function

    Public Function GetPVTStatus(ByVal objRequest As GetPVTStatusRequest) As GetPVTStatusResponse
        ' Only the operation and ticket number are sent.
        Return PVTStatus(New GetPVTStatusResponse, "getPVTStatus", objRequest.TicketNumber)
    End Function

    ''' <summary>
    ''' The operation and ticket number are appended to the caller's parameters. Parameters are
    ''' matched by name, so their order does not matter. The constraint requires each response type
    ''' to derive from GetPVTStatusResponse.
    ''' </summary>
    Private Function PVTStatus(Of T As GetPVTStatusResponse)(ByVal objResponse As T, ByVal strOperation As String, ByVal strTicketNumber As String, ByVal ParamArray oParam() As SqlParameter) As T
        oParam = oParam.Concat({NewParameter("@nvOperation", strOperation), NewParameter("@nvTicketNumber", strTicketNumber)}).ToArray()
        Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, TicketProcedure, oParam)
            If oDR.Read() Then
                objResponse.TicketNumber = oDR("TicketNumber").ToString()
                ' Amount and AmountPaid are assigned from the raw column values.
                objResponse.Amount = oDR("Amount")
                objResponse.AmountPaid = oDR("AmountPaid")
                objResponse.Status = oDR("Status").ToString()
                SetResponse(objResponse, "000", "SUCCESS")
            Else
                ' For payments, the class summary also counts a closed PVT among the cases
                ' answered "111".
                SetResponse(objResponse, "111", NoMatchingTicket)
            End If
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' Nothing is held, so Dispose only lets callers use Using; ConfigurableAction does the same
    ''' with BO_Case.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' Adds two more configured actions that reuse the Protected ConfigurableAction inherited from
''' BO_Ticket.
''' </summary>
Public Class BO_TicketTMA2004
    Inherits BO_Ticket

    ''' <summary>
    ''' In the tests, operation 24 moves ticket 14 from stage 4 to 8, and operation 25 moves ticket
    ''' 15 from stage 4 to 5.
    ''' </summary>
    Private Const AppealNotContestedTMA2004Operation As Integer = 24
    Private Const MarkNoticeOfAcceptanceReadyTMA2004Operation As Integer = 25

    Public Property AppealNotContestedTMA2004RequestInfo As AppealNotContestedTMA2004RequestInfo
    Public Property AppealNotContestedTMA2004ResponseInfo As configurableActionResponseInfo
    Public Property MarkNoticeOfAcceptanceReadyTMA2004RequestInfo As MarkNoticeOfAcceptanceReadyTMA2004RequestInfo
    Public Property MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo As configurableActionResponseInfo

    ''' <summary>
    ''' As with the base class's wrappers, the request must be assigned first, and the result
    ''' replaces the response property.
    ''' </summary>
    Public Sub AppealNotContestedTMA2004()
        AppealNotContestedTMA2004ResponseInfo = ConfigurableAction(AppealNotContestedTMA2004Operation, AppealNotContestedTMA2004RequestInfo)
    End Sub

    Public Sub MarkNoticeOfAcceptanceReadyTMA2004()
        MarkNoticeOfAcceptanceReadyTMA2004ResponseInfo = ConfigurableAction(MarkNoticeOfAcceptanceReadyTMA2004Operation, MarkNoticeOfAcceptanceReadyTMA2004RequestInfo)
    End Sub

End Class
End Namespace
