''' <summary>
''' Calls the ticket action services over SOAP and then reads the tests' database to check what each
''' call changed. Each test works on its own ticket ID, and on its own card number, from the seeded
''' data, so one test's changes do not meet another's. The pattern is the same in each test: call,
''' check ErrorCode, then query the row or event the call should have written.
''' </summary>
Public Class TicketActionTests

    ''' <summary>
    ''' Each constant is passed as ns to CallMethod, which puts it in the method element's xmlns and
    ''' in front of the method name in SOAPAction.
    ''' </summary>
    Private Const TorriZa As String = "http://www.torriZa.com/"
    Private Const TicketService As String = "http://www.ticketservice.example/"
    Private Const ParkingService As String = "http://www.parkingservice.example/"

    ''' <summary>
    ''' This covers services whose web method has the same name as the service and whose request
    ''' root is the service name plus RequestInfo. For example, MarkNoticeOfAcceptanceReady sends
    ''' &lt;MarkNoticeOfAcceptanceReadyRequestInfo&gt;. stageId is the stage the caller claims the
    ''' ticket is at.
    ''' </summary>
    Private Shared Function Action(service As String, ns As String, ticketId As Integer, stageId As Integer) As XElement
        ' The request classes spell the attendant and reason elements two ways; each reads its own.
        Return CallMethod(service, service, ns, $"<{service}RequestInfo><intTicketID>{ticketId}</intTicketID><intAttendantID>1</intAttendantID><intAttendantId>1</intAttendantId>" &
                          $"<intReasonId>1</intReasonId><intReasonID>1</intReasonID><strNotes>done</strNotes><dtEventDateTime>2026-12-01T10:00:00</dtEventDateTime>" &
                          $"<intStageID>{stageId}</intStageID></{service}RequestInfo>")
    End Function

    ''' <summary>
    ''' The columns are service, namespace, ticket, the stage sent with the request, and the StageID
    ''' the ticket should then hold. Two operations lead to stage 5.
    ''' </summary>
    <Theory>
    <InlineData("MarkNoticeOfAcceptanceReady", TorriZa, 11, 4, 5)>
    <InlineData("MarkNoticeOfRejectionReady", TicketService, 12, 4, 6)>
    <InlineData("VehicleAcceptedAtPound", TorriZa, 13, 2, 7)>
    <InlineData("AppealNotContestedTMA2004", TorriZa, 14, 4, 8)>
    <InlineData("MarkNoticeOfAcceptanceReadyTMA2004", TicketService, 15, 4, 5)>
    Public Sub ConfiguredActionMovesTheTicketToItsNextStage(service As String, ns As String, ticketId As Integer, stageId As Integer, nextStageId As Integer)
        ' "000" means the case accepted the action and recorded it.
        Assert.Equal("000", Field(Action(service, ns, ticketId, stageId), "ErrorCode"))
        Assert.Equal(nextStageId, Query(Of Integer)("SELECT StageID FROM ticket WHERE TicketID = @p0", ticketId))
        ' The same request is repeated unchanged. Ticket 11, for example, now holds stage 5 while
        ' the request still says 4, so the case refuses it with "100" because the ticket has moved
        ' on.
        Dim again = Action(service, ns, ticketId, stageId)
        Assert.Equal("100", Field(again, "ErrorCode"))
        Assert.Equal("WSPCNMovedToAnotherStage", Field(again, "ErrorMessage"))
    End Sub

    <Fact>
    Public Sub ActionNotAllowedAtTheTicketsStageIsRefused()
        ' Ticket 18 really is at stage 1, so the stage check passes, but the operation is not
        ' allowed at that stage.
        Dim refused = Action("MarkNoticeOfAcceptanceReady", TorriZa, 18, 1)
        Assert.Equal("001", Field(refused, "ErrorCode"))
        Assert.Equal("ActionNotPermitted", Field(refused, "ErrorMessage"))
        ' A refused action must leave the stage as it was.
        Assert.Equal(1, Query(Of Integer)("SELECT StageID FROM ticket WHERE TicketID = 18"))
    End Sub

    <Fact>
    Public Sub AllowAdditionalDaysMovesTheNextStageDate()
        ' The operation is AddAdditionalDays on the AllowAdditionalDays service. The request root
        ' starts with a lower-case a, and the notes go in ntxtNotes, not strNotes.
        Dim allowed = CallMethod("AllowAdditionalDays", "AddAdditionalDays", ParkingService,
            "<allowAdditionalDaysRequestInfo><intTicketID>16</intTicketID><ntxtNotes>more time</ntxtNotes><intAttendantID>1</intAttendantID>" &
            "<dtEventDateTime>2026-12-01T10:00:00</dtEventDateTime><intStageID>1</intStageID><intNoOfDays>14</intNoOfDays><intReasonID>3</intReasonID>" &
            "<intAssignedTo>5</intAssignedTo></allowAdditionalDaysRequestInfo>")
        Assert.Equal("000", Field(allowed, "ErrorCode"))
        ' This is the date expected after intNoOfDays=14 is applied. Changing the days or the
        ' seeded ticket means changing this date too.
        Assert.Equal(New DateTime(2027, 1, 24), Query(Of Date)("SELECT NextStageDate FROM ticket WHERE TicketID = 16"))
        ' intAssignedTo reaches the case as intUserAssignedTo. 26 is BO_Ticket's additional-days
        ' operation ID, so this row is the event the case recorded.
        Assert.Equal(5, Query(Of Integer)("SELECT UserAssignedTo FROM ticketevent WHERE TicketID = 16 AND OperationID = 26"))
    End Sub

    <Fact>
    Public Sub ChangePVTRemovalStageRecordsTheNewRemovalStage()
        ' The ticket is sent as intObjectID (17), not intTicketID. The operation, 27, comes from
        ' the request itself.
        Dim changed = CallMethod("ChangePVTRemovalStage", "bn", ParkingService,
            "<ChangePVTRemovalStageRequestInfo><dtPoundChargeDate>2026-12-02T00:00:00</dtPoundChargeDate><intRVID>9</intRVID><intPoundID>3</intPoundID>" &
            "<nvBayNumber>B7</nvBayNumber><intNewRemovalStageID>2</intNewRemovalStageID><intObjectID>17</intObjectID><intAttendantID>1</intAttendantID>" &
            "<strNotes>moved</strNotes><intStageID>7</intStageID><intOperationID>27</intOperationID></ChangePVTRemovalStageRequestInfo>")
        Assert.Equal("000", Field(changed, "ErrorCode"))
        ' CONCAT_WS joins the three columns with '/'. "2/3/B7" is the new removal stage, pound and
        ' bay sent in the request.
        Assert.Equal("2/3/B7", Query(Of String)("SELECT CONCAT_WS('/', RemovalStageID, PoundID, BayNumber) FROM ticket WHERE TicketID = 17"))
        ' Exactly one event for operation 27 shows that the case recorded the action once.
        Assert.Equal(1L, Query(Of Long)("SELECT COUNT(*) FROM ticketevent WHERE TicketID = 17 AND OperationID = 27"))
    End Sub

    <Fact>
    Public Sub AddPrePayCardRefusesARepeatedCardNumber()
        ' A lambda, so the identical request can be sent twice.
        Dim add = Function() CallMethod("AddPrePayCard", "addPrePayCard", ParkingService,
            "<addPrePayRequestInfo><nvCardNumber>C100</nvCardNumber><decCardValue>20.50</decCardValue><dtExpiryDate>2027-12-31T00:00:00</dtExpiryDate>" &
            "<intAttendantID>1</intAttendantID></addPrePayRequestInfo>")
        Assert.Equal("000", Field(add(), "ErrorCode"))
        ' The 20.50 sent in the request is stored as the card's value.
        Assert.Equal(20.5D, Query(Of Decimal)("SELECT CardValue FROM prepaycard WHERE CardNumber = 'C100'"))
        Dim repeated = add()
        ' The second add of C100 is refused by the procedure, which returns "002" together with
        ' its message.
        Assert.Equal("002", Field(repeated, "ErrorCode"))
        Assert.Equal("PRE PAY CARD NUMBER ALREADY EXISTS", Field(repeated, "ErrorMessage"))
    End Sub

End Class
