''' <summary>
''' Tests the penalty ticket operations of CPMSWSTest and the payment operations of PayUnPayTest
''' through CallMethod, reading results with Field, Fields and Query. Listing and search must leave
''' out closed tickets unless IncludeClosed is true. A payment must close a ticket once it is fully
''' paid, and taking a payment back must reopen it. A failing call must be logged and mailed.
''' PVT4003 is paid and unpaid within one test, so those steps depend on their order.
''' </summary>
Public Class CPMSTests

    ''' <summary>
    ''' The Boolean is lower-cased because ToString gives True or False, while XML Schema booleans
    ''' are written in lower case.
    ''' </summary>
    Private Shared Function GetPVTs(method As String, reg As String, includeClosed As Boolean) As XElement
        Return CallMethod("CPMSWSTest", method, Tempuri, $"<reg>{reg}</reg><CountryID>44</CountryID><CategoryID>2</CategoryID><TypeID>3</TypeID>" &
                          $"<IncludeClosed>{includeClosed.ToString().ToLower()}</IncludeClosed><LocaleID>en</LocaleID>")
    End Function

    Private Shared Function SearchPVT(method As String, ticketNumber As String, includeClosed As Boolean) As XElement
        Return CallMethod("CPMSWSTest", method, Tempuri, $"<ticketNumber>{ticketNumber}</ticketNumber><IncludeClosed>{includeClosed.ToString().ToLower()}</IncludeClosed><locale>en</locale>")
    End Function

    ''' <summary>
    ''' kiosk is raw XML appended to the body and is empty by default; the payment identifier is
    ''' always card.
    ''' </summary>
    Private Shared Function Payment(method As String, ticketNumber As String, amount As String, receipt As String, Optional paymentDate As String = "2026-12-01T10:00:00", Optional kiosk As String = "") As XElement
        Return CallMethod("PayUnPayTest", method, Tempuri, $"<ticketNumber>{ticketNumber}</ticketNumber><amount>{amount}</amount><paymentDate>{paymentDate}</paymentDate>" &
                          $"<receiptNumber>{receipt}</receiptNumber><paymentIdentifier>card</paymentIdentifier>{kiosk}")
    End Function

    <Fact>
    Public Sub GetPVTsListsClosedPVTsOnlyWhenIncluded()
        Assert.Equal({"PVT4001"}, Fields(GetPVTs("GetPVTsTest", "CP51MSA", False), "ticketnumber"))
        Dim all = GetPVTs("GetPVTsTest2", "CP51MSA", True)
        Assert.Equal("000", Field(all, "ResponseCode"))
        Assert.Equal({"PVT4001", "PVT4002"}, Fields(all, "ticketnumber"))
        Assert.Equal("111", Field(GetPVTs("GetPVTsTest", "NOPE", True), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub SearchPVTFindsAClosedPVTOnlyWhenIncluded()
        Dim open = SearchPVT("SearchPVTTest", "PVT4001", False)
        Assert.Equal("000", Field(open, "ResponseCode"))
        Assert.Equal("CP51MSA", Field(open, "regNumber"))
        ' A closed ticket searched without IncludeClosed gives the same 111 as an unknown one.
        Assert.Equal("111", Field(SearchPVT("SearchPVTTest", "PVT4002", False), "ResponseCode"))
        Assert.Equal("PVT4002", Field(SearchPVT("SearchPVTTest2", "PVT4002", True), "ticketnumber"))
        Assert.Equal("111", Field(SearchPVT("SearchPVTTest2", "NOPE", True), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub PaymentsCloseThePVTAndTakingOneBackOpensIt()
        Assert.Equal("Open", Field(Payment("PayCPMSTicketTest", "PVT4003", "20", "R1"), "Status"))
        ' The second payment brings the total to 20 + 30 = 50, the full amount, which turns Open
        ' into Paid; any further payment on the paid ticket is refused with 111.
        Assert.Equal("Paid", Field(Payment("PayCPMSTicketTest", "PVT4003", "30", "R2"), "Status"))
        Dim status = CallMethod("PayUnPayTest", "GetPVTStatusTest", Tempuri, "<ticketNumber>PVT4003</ticketNumber>")
        Assert.Equal({"Paid", "50.00", "50.00"}, {Field(status, "Status"), Field(status, "Amount"), Field(status, "AmountPaid")})
        Assert.Equal("111", Field(Payment("PayCPMSTicketTest", "PVT4003", "5", "R3"), "ResponseCode"))

        ' Taking back receipt R2 removes its 30, which leaves 20.00 paid and the ticket Open
        ' again; a second take-back of R2 through UnPayCPMSTicketTest2 gives 111.
        Dim unpaid = Payment("UnPayCPMSTicketTest", "PVT4003", "30", "R2")
        Assert.Equal({"000", "Open", "20.00"}, {Field(unpaid, "ResponseCode"), Field(unpaid, "Status"), Field(unpaid, "AmountPaid")})
        Assert.Equal("111", Field(Payment("UnPayCPMSTicketTest2", "PVT4003", "30", "R2"), "ResponseCode"))
        Assert.Equal("111", Field(Payment("PayCPMSTicketTest", "NOPE", "5", "R4"), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub PayCPMSTicket2KeepsTheKiosk()
        Dim paid = Payment("PayCPMSTicketTest2", "PVT4004", "10", "K1", kiosk:="<kioskID>KIOSK7</kioskID><kioskPayDateTime>2026-12-01 11:00</kioskPayDateTime>")
        Assert.Equal("000", Field(paid, "ResponseCode"))
        Assert.Equal("KIOSK7 2026-12-01 11:00", Query(Of String)("SELECT CONCAT_WS(' ', KioskID, KioskPayDateTime) FROM payment WHERE ReceiptNumber = @p0", "K1"))
    End Sub

    <Fact>
    Public Sub AFailedCallIsLoggedAndMailed()
        ' This payment date is expected to make the service fail, so it answers 002 with a generic
        ' message.
        Dim failed = Payment("PayCPMSTicketTest", "PVT4004", "10", "FAIL1", paymentDate:="0001-01-01T00:00:00")
        Assert.Equal({"002", "INTERNAL ERROR"}, {Field(failed, "ResponseCode"), Field(failed, "ResponseMessage")})
        Assert.Contains("The call to the PayCPMSTicket service has failed", File.ReadAllText(Path.Combine(Root, "logs", "CPMS.log")))
        ' The mail is looked for as a file in a folder and may arrive after the response. The
        ' check is therefore retried up to 20 times, 250 ms apart, for about 5 seconds before the
        ' final assert.
        Dim mailed = Function() Directory.GetFiles(Path.Combine(Root, "logs", "mail", "new")).Any(Function(f) File.ReadAllText(f).Contains("ReceiptNumber:FAIL1"))
        For i = 1 To 20
            If mailed() Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Assert.True(mailed())
    End Sub

End Class
