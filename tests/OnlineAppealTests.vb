''' <summary>
''' Tests the OnlineAppeal service, whose calls carry an AuthHeader in the SOAP header. It covers
''' ticket details, photographs, starting an appeal and uploading documents, checking each by
''' response code. Where the service writes them, it also checks the database rows and the log file.
''' Every call without the right credentials must be refused before the ticket is even looked up.
''' </summary>
Public Class OnlineAppealTests

    ''' <summary>
    ''' Sent as the SOAP header of every successful call here; the Theory below shows that a wrong
    ''' password is refused.
    ''' </summary>
    Private Const Credentials As String = "<AuthHeader xmlns=""http://tempuri.org/""><Username>appeals</Username><Password>appeals-test</Password></AuthHeader>"

    ''' <summary>
    ''' regNumber defaults to empty; a registration that does not match the ticket gives the same
    ''' 111 as an unknown ticket.
    ''' </summary>
    Private Shared Function SendTicketDetails(ticketNumber As String, Optional regNumber As String = "") As XElement
        Return CallMethod("OnlineAppeal", "SendTicketDetails", Tempuri,
                          $"<SearchPVTRequest><regNumber>{regNumber}</regNumber><ticketnumber>{ticketNumber}</ticketnumber></SearchPVTRequest>", Credentials)
    End Function

    ''' <summary>
    ''' The contact details are fixed; the appeal numbering test checks how PersonType and the
    ''' address parts are stored.
    ''' </summary>
    Private Shared Function InitiateAppeal(ticketNumber As String) As XElement
        Return CallMethod("OnlineAppeal", "InitiateAppeal", Tempuri,
            $"<AppealRequest><customerNotes>I was loading</customerNotes><ticketnumber>{ticketNumber}</ticketnumber><contactDetails>" &
            "<firstName>Ann</firstName><lastName>Lee</lastName><aptNumber>Flat 2</aptNumber><houseNumber>12A</houseNumber><streetName>Mill Lane</streetName>" &
            "<address1>Town</address1><address2>County</address2><postCode>AB1 2CD</postCode><phoneNumber>0123</phoneNumber><email>ann@example.com</email>" &
            "<mobileNumber>0777</mobileNumber><PersonType>2</PersonType></contactDetails></AppealRequest>", Credentials)
    End Function

    <Fact>
    Public Sub SendTicketDetailsReturnsTheTicketOrNoMatch()
        Dim ticket = SendTicketDetails("PVT1001", "AB12CDE")
        Assert.Equal("000", Field(ticket, "ResponseCode"))
        Assert.Equal("SUCCESS", Field(ticket, "ResponseLevel"))
        Assert.Equal("AB12CDE", Field(ticket, "regNumber"))
        Assert.Equal("PVT1001", Field(ticket, "ticketnumber"))
        ' The amount is parsed with the invariant culture so that its decimal point is read the
        ' same way on any machine.
        Assert.Equal(60D, Decimal.Parse(Field(ticket, "amount"), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("High Street", Field(ticket, "location"))
        Assert.Equal("2026-11-02T09:15:00", Field(ticket, "issueDate"))
        Assert.Equal("Parked on double yellow lines", Field(ticket, "offencedesc"))
        Assert.Equal("PCN Issued", Field(ticket, "stage"))
        Assert.Equal("Pay within 14 days to pay the discounted amount.", Field(ticket, "message"))
        Assert.Equal("2026-11-03T00:00:00", Field(ticket, "FixedChargeNoticeDate"))
        ' The lookup must leave an entry with the ticket number in the external web service log.
        Assert.Contains("TicketNumber:PVT1001", File.ReadAllText(Path.Combine(Root, "logs", "ExternalWS.log")))

        For Each unknown In {SendTicketDetails("NOPE"), SendTicketDetails("PVT1001", "OTHER1")}
            Assert.Equal("111", Field(unknown, "ResponseCode"))
            Assert.Equal("NO MATCHING TICKET FOUND IN SYSTEM", Field(unknown, "ResponseMessage"))
        Next
    End Sub

    ''' <summary>
    ''' Each case either omits the header or sends a wrong password. The calls for ticket NOPE still
    ''' get an authentication failure rather than 111, so the credentials are checked before the
    ''' ticket is looked up.
    ''' </summary>
    <Theory>
    <InlineData("SendTicketDetails", "<SearchPVTRequest><ticketnumber>PVT1001</ticketnumber></SearchPVTRequest>", "")>
    <InlineData("GetPhotograph", "<GetPhotographRequest><ticketnumber>PVT1001</ticketnumber></GetPhotographRequest>", "")>
    <InlineData("InitiateAppeal", "<AppealRequest><ticketnumber>NOPE</ticketnumber></AppealRequest>", "")>
    <InlineData("UploadScannedDocuments", "<UploadDocumentRequest><ticketnumber>NOPE</ticketnumber></UploadDocumentRequest>", "")>
    <InlineData("SendTicketDetails", "<SearchPVTRequest><ticketnumber>PVT1001</ticketnumber></SearchPVTRequest>",
                "<AuthHeader xmlns=""http://tempuri.org/""><Username>appeals</Username><Password>guess</Password></AuthHeader>")>
    Public Sub CallsWithoutTheAppealCredentialsAreRefused(method As String, body As String, header As String)
        ' Post gives the raw HTTP response, so both the failure status and the fault text can be
        ' checked.
        Dim response = Post("OnlineAppeal", method, Tempuri, body, header)
        Dim text = response.Content.ReadAsStringAsync().Result
        Assert.False(response.IsSuccessStatusCode, text)
        Assert.Contains("AUTHENTICATION FAILED", text)
    End Sub

    <Fact>
    Public Sub InitiateAppealNumbersEachAppealFromTheAppealPattern()
        ' Counts the server's connected client threads. The first, refused appeal runs before the
        ' baseline is taken, so any connections it opens are counted in the baseline.
        Dim openConnections = Function() Query(Of Long)("SELECT VARIABLE_VALUE FROM information_schema.GLOBAL_STATUS WHERE VARIABLE_NAME = 'THREADS_CONNECTED'")
        InitiateAppeal("NOPE")
        Dim connectionsBefore = openConnections()
        Dim first = InitiateAppeal("PVT1002")
        Assert.Equal("000", Field(first, "ResponseCode"))
        Assert.Equal("PVT1002", Field(first, "pvtNumber"))
        Assert.Equal("APL00001", Field(first, "appealNumber"))
        ' Starting the appeal moves the ticket to StageID 4 and stores the contact. The contact's
        ' category comes from PersonType 2, and its first address line is joined from aptNumber, a
        ' comma, houseNumber and streetName.
        Assert.Equal(4, Query(Of Integer)("SELECT StageID FROM ticket WHERE TicketNumber = @p0", "PVT1002"))
        Assert.Equal("2 Flat 2, 12A Mill Lane", Query(Of String)("SELECT CONCAT(c.ContactCategoryID, ' ', c.AddressLine1) FROM contact c JOIN ticket t ON t.ContactID = c.ContactID WHERE t.TicketNumber = @p0", "PVT1002"))
        ' Numbers run on from the previous appeal, 00001 then 00002, and a second appeal on the
        ' same ticket is refused with 223.
        Assert.Equal("APL00002", Field(InitiateAppeal("PVT1003"), "appealNumber"))
        Assert.Equal("223", Field(InitiateAppeal("PVT1002"), "ResponseCode"))
        ' Equal counts show that the appeals, the refused ones included, leave no extra MariaDB
        ' connection open.
        Assert.Equal(connectionsBefore, openConnections())
    End Sub

    <Fact>
    Public Sub InitiateAppealRefusesUnknownClosedAndUnnumberableTickets()
        Assert.Equal("111", Field(InitiateAppeal("NOPE"), "ResponseCode"))
        ' PVT1005 gets 223, as PVT1002 does on its second appeal; PVT2001 and PVT2003 get 224
        ' because no appeal number can be generated for them.
        Assert.Equal("223", Field(InitiateAppeal("PVT1005"), "ResponseCode"))
        Dim exhausted = InitiateAppeal("PVT2001")
        Assert.Equal("224", Field(exhausted, "ResponseCode"))
        Assert.Equal("ERROR GENERATING APPEAL NUMBER", Field(exhausted, "ResponseMessage"))
        Assert.Equal("224", Field(InitiateAppeal("PVT2003"), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub UploadScannedDocumentsCountsOnlyDocumentsWithContent()
        Dim document = Function(name As String, content As String) $"<documents><name>{name}</name><type>application/pdf</type><content>{content}</content></documents>"
        Dim upload = Function(ticketNumber As String, documents As String) CallMethod("OnlineAppeal", "UploadScannedDocuments", Tempuri,
            $"<UploadDocumentRequest><ticketnumber>{ticketNumber}</ticketnumber><customerNotes>evidence</customerNotes><documents>{documents}</documents></UploadDocumentRequest>", Credentials)

        ' Three documents are sent and the one with empty content is skipped. So 2 out of 3 are
        ' processed, and two document rows are stored under upload events (OperationID 14) for
        ' TicketID 4.
        Dim uploaded = upload("PVT1004", document("a.pdf", "QUJD") & document("b.pdf", "") & document("c.pdf", "REVG"))
        Assert.Equal("000", Field(uploaded, "ResponseCode"))
        Assert.Equal("2 out of 3 Documents processed", Field(uploaded, "ResponseMessage"))
        Assert.Equal(2L, Query(Of Long)("SELECT COUNT(*) FROM document d JOIN ticketevent e ON e.EventID = d.EventID WHERE d.TicketID = 4 AND e.OperationID = 14"))
        ' An upload with no documents gives 112, and an unknown ticket gives 111 even when a
        ' document is sent.
        Assert.Equal("112", Field(upload("PVT1004", ""), "ResponseCode"))
        Assert.Equal("111", Field(upload("NOPE", document("a.pdf", "QUJD")), "ResponseCode"))
    End Sub

    <Fact>
    Public Sub GetPhotographReturnsTheTicketsPhotographs()
        Dim photographs = CallMethod("OnlineAppeal", "GetPhotograph", Tempuri, "<GetPhotographRequest><ticketnumber>PVT1001</ticketnumber></GetPhotographRequest>", Credentials)
        Assert.Equal("000", Field(photographs, "ResponseCode"))
        Assert.Equal({"front.jpg", "rear.jpg"}, Fields(photographs, "name"))
        ' Names and contents are compared as lists, in the same order.
        Assert.Equal({"ZnJvbnQ=", "cmVhcg=="}, Fields(photographs, "content"))
        Assert.Equal("111", Field(CallMethod("OnlineAppeal", "GetPhotograph", Tempuri, "<GetPhotographRequest><ticketnumber>NOPE</ticketnumber></GetPhotographRequest>", Credentials), "ResponseCode"))
    End Sub

End Class
