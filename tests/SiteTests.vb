''' <summary>
''' Fetches each listed service's WSDL over HTTP through Describe and checks that every named web
''' method appears in it as a wsdl:operation. A second test checks that, after one such request, the
''' site's log file exists under the repository root. Both tests need the site running at the
''' address Soap uses.
''' </summary>
Public Class SiteTests

    ''' <summary>
    ''' Each row gives the service first; ParamArray gathers the rest as the operation names
    ''' expected. ChangePVTRemovalStage is expected to expose an operation named bn.
    ''' </summary>
    <Theory>
    <InlineData("AddPrePayCard", "addPrePayCard")>
    <InlineData("AllowAdditionalDays", "AddAdditionalDays")>
    <InlineData("AppealNotContestedTMA2004", "AppealNotContestedTMA2004")>
    <InlineData("ChangePVTRemovalStage", "bn")>
    <InlineData("CPMSPermits", "GetPermit", "GetPermitByReg", "RenewPermit")>
    <InlineData("CPMSPermits2", "GetPermit2", "GetPermitByReg2", "RenewPermit2")>
    <InlineData("CPMSPvt", "GetPVTs", "SearchPVT")>
    <InlineData("CPMSPvt2", "GetPVTs2", "SearchPVT2")>
    <InlineData("CPMStoPRIRORIOWebService", "PayCPMSTicket", "UnPayCPMSTicket", "GetPVTStatus")>
    <InlineData("CPMStoPRIRORIOWebService2", "PayCPMSTicket2", "UnPayCPMSTicket2")>
    <InlineData("CPMSWSTest", "GetPVTsTest", "GetPermitTest", "GetPermitByRegTest", "RenewPermitTest", "SearchPVTTest", "GetPVTsTest2", "GetPermitTest2", "GetPermitByRegTest2", "RenewPermitTest2", "SearchPVTTest2")>
    <InlineData("MarkNoticeOfAcceptanceReady", "MarkNoticeOfAcceptanceReady")>
    <InlineData("MarkNoticeOfAcceptanceReadyTMA2004", "MarkNoticeOfAcceptanceReadyTMA2004")>
    <InlineData("MarkNoticeOfRejectionReady", "MarkNoticeOfRejectionReady")>
    <InlineData("OnlineAppeal", "SendTicketDetails", "GetPhotograph", "InitiateAppeal", "UploadScannedDocuments")>
    <InlineData("PayUnPayTest", "PayCPMSTicketTest", "UnPayCPMSTicketTest", "GetPVTStatusTest", "PayCPMSTicketTest2", "UnPayCPMSTicketTest2")>
    <InlineData("VehicleAcceptedAtPound", "VehicleAcceptedAtPound")>
    Public Sub EveryServiceDescribesItsWebMethods(service As String, ParamArray methods() As String)
        ' The WSDL is fetched once per row, and every expected name is then searched for in that
        ' one text.
        Dim description = Describe(service)
        For Each method In methods
            ' The match is on exact text, including case and quoting. For AddPrePayCard the text
            ' looked for is <wsdl:operation name="addPrePayCard">, so the lower-case method name
            ' must stay as it is.
            Assert.Contains($"<wsdl:operation name=""{method}"">", description)
        Next
    End Sub

    <Fact>
    Public Sub ApplicationStartCreatesTheLogFile()
        ' Only the request matters here: the returned WSDL is discarded, and the call ensures the
        ' site has handled a request before the file is checked.
        Describe("OnlineAppeal")
        ' Root climbs from the test binaries to the folder holding start.sh, and the log is
        ' expected at logs/ExternalWS.log beneath it.
        Assert.True(File.Exists(Path.Combine(Root, "logs", "ExternalWS.log")))
    End Sub

End Class
