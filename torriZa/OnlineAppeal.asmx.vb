Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Web
Imports torriZa.BO

''' <summary>
''' Exposes SOAP operations that let an external online-appeal channel look up a parking ticket,
''' fetch its photographs, raise an appeal case with the appellant's contact details, and attach
''' scanned documents. Each web method first calls CheckAuthentication against the SOAP header, then
''' delegates to the BO_Ticket, BO_Case and BO_Object business objects, and turns every outcome into
''' a ResponseCode, ResponseLevel and ResponseMessage triple. InitiateAppeal chains a ticket lookup,
''' two event validations, a contact insert, generation of the next appeal number from the case
''' type's pattern, and a final event check. Event parameters come from an XML block per operation,
''' read by getTicketDetails. Each call ends by appending one log record through WriteLogString,
''' which a named mutex serializes across threads and processes.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class OnlineAppeal
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Filled by ASP.NET from the incoming SOAP header, because each web method carries
    ''' SoapHeaderAttribute("Authentication"). It stays Nothing when the caller sends no header,
    ''' which CheckAuthentication treats as a failure.
    ''' </summary>
    Public Authentication As AuthHeader
    ''' <summary>
    ''' Read from application state when the service instance is built. ASP.NET creates a new
    ''' instance for each request, so a changed application value takes effect on the next call.
    ''' </summary>
    Dim OnlineAppealWSlogFileName As String = CStr(Application("ExternalWSOnlineAppeallogFileName"))
    ''' <summary>
    ''' Kept as text but used directly as an If condition in WriteLogString, where VB converts it to
    ''' Boolean. It must hold text such as True, False or a number; other text makes that conversion
    ''' throw.
    ''' </summary>
    Dim OnlineAppealWSloggingOn As String = CStr(Application("ExternalWSloggingOn"))

    ''' <summary>
    ''' SOAP header type that callers send with each request. Its two public fields are what the
    ''' serializer reads from the header XML.
    ''' </summary>
    Public Class AuthHeader
        Inherits SoapHeader
        Public Username As String
        Public Password As String
    End Class

    ''' <summary>
    ''' Refuses the call unless the Authentication header holds the OnlineAppealUsername and
    ''' OnlineAppealPassword settings.
    ''' </summary>
    Private Sub CheckAuthentication()
        ' A missing header or an empty username fails before any comparison, so an empty username
        ' never reaches the settings check. Both values are compared as plain, case-sensitive
        ' strings.
        If Authentication Is Nothing OrElse String.IsNullOrEmpty(Authentication.Username) _
            OrElse Authentication.Username <> System.Configuration.ConfigurationManager.AppSettings("OnlineAppealUsername") _
            OrElse Authentication.Password <> System.Configuration.ConfigurationManager.AppSettings("OnlineAppealPassword") Then
            ' ClientFaultCode marks the fault as the caller's. The exception is thrown before any
            ' business call or logging, so rejected calls leave no log record.
            Throw New SoapException("AUTHENTICATION FAILED", SoapException.ClientFaultCode)
        End If
    End Sub

    ''' <summary>
    ''' Passes the request straight to GetPVTTicketDetails and returns its response object
    ''' unchanged. Any exception becomes an ERROR response carrying the exception text, and the
    ''' request identifiers and outcome are logged afterwards.
    ''' </summary>
    <WebMethod()> _
    <System.Web.Services.Protocols.SoapHeaderAttribute("Authentication")> _
    Public Function SendTicketDetails(ByVal objRequest As SearchPVTTicketRequest) As SearchPVTTicketResponse
        CheckAuthentication()

        Dim objResponse As New SearchPVTTicketResponse()

        Dim out As New OnlineAppealResponseStruct
        out.LogStr = DateTime.Now & " : SendTicketDetails invoked" & vbCrLf
        ' This runs outside the Try, so a Nothing request raises a SOAP fault here instead of
        ' producing an ERROR response.
        out.LogStr += "TicketNumber:" & objRequest.ticketnumber & " ; RegistrationNumber :" & objRequest.regNumber & " ; OffenceDate  :" & objRequest.offenceDate & vbCrLf
        Using objBOTicket As New torriZa.BO.BO_Ticket()
            With objBOTicket
                Try
                    ' Replaces the pre-built response as a whole. The new object from the
                    ' constructor survives only when this call throws.
                    objResponse = .GetPVTTicketDetails(objRequest)
                Catch ex As Exception
                    ' Unlike the other methods, this branch assigns no ResponseCode. The caller
                    ' receives whatever code the newly constructed response holds, together with
                    ' the raw exception message.
                    With objResponse
                        .ResponseLevel = "ERROR"
                        .ResponseMessage = ex.Message
                    End With
                End Try
            End With
        End Using
        ' The outcome is appended only after the Using block has disposed the business object, so
        ' the log reflects the final response, including error responses.
        out.LogStr += "ResponseCode:" + objResponse.ResponseCode + " ResponseLevel:" + objResponse.ResponseLevel + " ResponseMessage:" + objResponse.ResponseMessage & vbCrLf
        WriteLogString(out.LogStr)
        Return objResponse
    End Function

    ''' <summary>
    ''' Works in two steps. getTicketDetailsForAppeal must confirm the ticket first, and only then
    ''' is getPhotographsforAppeal asked for the images.
    ''' </summary>
    <WebMethod()> _
    <System.Web.Services.Protocols.SoapHeaderAttribute("Authentication")> _
    Public Function GetPhotograph(ByVal objRequest As GetPhotographRequest) As GetPhotographResponse
        CheckAuthentication()
        Dim objResponse As New GetPhotographResponse()
        Dim out As New OnlineAppealResponseStruct
        out.LogStr = DateTime.Now & " : GetPhotograph invoked" & vbCrLf
        out.LogStr += "TicketNumber:" & objRequest.ticketnumber & vbCrLf
        Using objBOTicket As New torriZa.BO.BO_Ticket()
            With objBOTicket
                Try

                    Dim objResponseAppeal As Appeal = .getTicketDetailsForAppeal(objRequest.ticketnumber)

                    ' Only "000" counts as a found ticket. Any other lookup code is reported as
                    ' 111, whatever the lookup returned.
                    If objResponseAppeal.ResponseCode = "000" Then
                        objResponse = .getPhotographsforAppeal(objRequest)
                    Else
                        objResponse.ResponseCode = "111"
                        objResponse.ResponseLevel = "ERROR"
                        objResponse.ResponseMessage = "NO MATCHING TICKET FOUND IN SYSTEM"
                    End If
                Catch ex As Exception
                    ' Exceptions become a fixed 002 message, so the exception text is not passed
                    ' to the caller, unlike SendTicketDetails.
                    With objResponse
                        .ResponseCode = "002"
                        .ResponseLevel = "ERROR"
                        .ResponseMessage = "INTERNAL ERRROR"
                    End With
                End Try
            End With
        End Using
        out.LogStr += "ResponseCode:" + objResponse.ResponseCode + " ResponseLevel:" + objResponse.ResponseLevel + " ResponseMessage:" + objResponse.ResponseMessage & vbCrLf
        WriteLogString(out.LogStr)
        Return objResponse
    End Function

    ''' <summary>
    ''' Gates appeal creation in order: ticket found (else 111), validateEventDetails passes and
    ''' validateEvent passes (else 223), contact saved (else 222), appeal number generated (else
    ''' 224), and the final event check does not return 003 (else 223). Exceptions anywhere become
    ''' 002 with the exception message. Every gate compares against "000", so each business call
    ''' must report success with exactly that code.
    ''' </summary>
    <WebMethod()> _
    <System.Web.Services.Protocols.SoapHeaderAttribute("Authentication")> _
    Public Function InitiateAppeal(ByVal objRequest As AppealRequest) As AppealResponse
        CheckAuthentication()
        'Set the appropriate values to the data access object

        Dim objResponse As New AppealResponse()
        Using objBOTicket As New torriZa.BO.BO_Ticket()
            Dim out As New OnlineAppealResponseStruct
            out.LogStr = DateTime.Now & " : InitiateAppeal invoked" & vbCrLf
            ' These lines run before the Try, so a request without contactDetails raises a SOAP
            ' fault here rather than a 002 response.
            out.LogStr += "TicketNumber:" & objRequest.ticketnumber & "; CustomerNote:" & objRequest.customerNotes & "; FirstName:" & objRequest.contactDetails.firstName & "; LastName:" & objRequest.contactDetails.lastName & "; AptNumber:" & objRequest.contactDetails.aptNumber & "; HouseNumber:" & objRequest.contactDetails.houseNumber & "; StreetName:" & objRequest.contactDetails.streetName & vbCrLf
            out.LogStr += "Address1:" & objRequest.contactDetails.address1 & "; Address2:" & objRequest.contactDetails.address2 & "; PostCode:" & objRequest.contactDetails.postCode & "; PhoneNumber:" & objRequest.contactDetails.phoneNumber & "; Email:" & objRequest.contactDetails.email & "; MobileNo:" & objRequest.contactDetails.mobileNumber & "; PersonType:" & objRequest.contactDetails.PersonType & vbCrLf & vbCrLf

            With objBOTicket
                Try

                    'Added a validation that the appeal should only allow if there is any appeal event associated with the stage and any other events are not associated with the stage.

                    Dim objResponseAppeal As Appeal = .getTicketDetailsForAppeal(objRequest.ticketnumber)

                    ' The ticket id, attendant, stage, contact and organisation ids taken from
                    ' this lookup feed every later step.
                    If objResponseAppeal.ResponseCode = "000" Then

                        Dim strResponseCode As String
                        ' First gate, run on its own BO_Case instance. Only its ResponseCode is
                        ' kept, so no state from this object carries into the next check.
                        Using objCase As New torriZa.BO.BO_Case()
                            With objCase
                                Dim objValidateAppeal As Appeal = .validateEventDetails(objResponseAppeal.intTicketID)
                                strResponseCode = objValidateAppeal.ResponseCode
                            End With
                        End Using

                        If strResponseCode = "000" Then

                            ' Second gate on a fresh BO_Case. The request is set through
                            ' ConfigurableCaseRequestInfo, and the verdict is read back from
                            ' ConfigurableCaseResponseInfo.ErrorCode after validateEvent.
                            Using objCase As New torriZa.BO.BO_Case()
                                With objCase
                                    'For Appeal the value of the populateDropdown is passed as '0' as we are not calling 
                                    'the populate dropdown method directly at this point. All the sub method are being 
                                    'called internally. Therefore, this value is not used in calling the sub method.
                                    .ConfigurableCaseRequestInfo.intTicketID = objResponseAppeal.intTicketID
                                    .validateEvent("0")
                                    strResponseCode = .ConfigurableCaseResponseInfo.ErrorCode

                                End With
                            End Using

                            If strResponseCode = "000" Then

                                'Insert Party data-------------------------------------------------    

                                Dim strCheckAptNumber As String
                                strCheckAptNumber = objRequest.contactDetails.aptNumber

                                ' The enclosing With is objBOTicket again, so the contact is built
                                ' and saved through the ticket business object, not a case object.
                                .AddContactRequestInfo.intAttendantID = objResponseAppeal.intAttendantId
                                .AddContactRequestInfo.intTicketID = objResponseAppeal.intTicketID

                                ' An empty PersonType defaults the contact category to 11. Any
                                ' other value must be integer text; otherwise Convert.ToInt32
                                ' throws FormatException, which is reported as 002 with its
                                ' message.
                                If objRequest.contactDetails.PersonType <> "" Then
                                    .AddContactRequestInfo.intContactCategoryID = Convert.ToInt32(objRequest.contactDetails.PersonType)
                                Else
                                    .AddContactRequestInfo.intContactCategoryID = 11
                                End If

                                .AddContactRequestInfo.nvSalutation = ""

                                .AddContactRequestInfo.nvFirstName = objRequest.contactDetails.firstName
                                .AddContactRequestInfo.nvSurName = objRequest.contactDetails.lastName


                                ' aptNumber may be empty but must not be Nothing, because .Length
                                ' on Nothing throws and is reported as 002. Example: apt "4B",
                                ' house "12", street "High St" gives "4B, 12 High St"; with an
                                ' empty apt the result is "12 High St".
                                If strCheckAptNumber.Length > 0 Then
                                    .AddContactRequestInfo.nvAddressLine1 = objRequest.contactDetails.aptNumber & ", " & objRequest.contactDetails.houseNumber & " " & objRequest.contactDetails.streetName
                                Else
                                    .AddContactRequestInfo.nvAddressLine1 = objRequest.contactDetails.houseNumber & " " & objRequest.contactDetails.streetName
                                End If

                                .AddContactRequestInfo.nvAddressLine2 = objRequest.contactDetails.address1
                                .AddContactRequestInfo.nvAddressLine3 = objRequest.contactDetails.address2
                                .AddContactRequestInfo.nvAddressLine4 = ""
                                .AddContactRequestInfo.nvAddressLine5 = ""
                                .AddContactRequestInfo.nvPostCode = objRequest.contactDetails.postCode
                                .AddContactRequestInfo.nvCountry = ""
                                .AddContactRequestInfo.nvEmail = objRequest.contactDetails.email
                                .AddContactRequestInfo.nvPhoneNo = objRequest.contactDetails.phoneNumber
                                .AddContactRequestInfo.nvMobileNo = objRequest.contactDetails.mobileNumber
                                .AddContactRequestInfo.nvComment = ""
                                .AddContactRequestInfo.ntxtNotes = ""
                                .AddContactRequestInfo.nv_BusinessName = ""
                                .AddContactRequestInfo.nv_HouseNumberName = objRequest.contactDetails.houseNumber
                                .AddContactRequestInfo.nv_StreetName = objRequest.contactDetails.streetName
                                .AddContactRequestInfo.nv_FlatNumberName = objRequest.contactDetails.aptNumber
                                .AddContactRequestInfo.nv_FlatAptType = ""
                                .AddContactRequestInfo.int_SourceType = 0 ' "Externally entered"

                                .AddContactRequestInfo.nvLocaleID = "en"
                                ' Passes the contact and organisation ids from the lookup to
                                ' AddContact along with the new details. The organisation id also
                                ' selects the appeal case type below.
                                .AddContactRequestInfo.intContactId = objResponseAppeal.intContactID
                                .AddContactRequestInfo.intOrganizationId = objResponseAppeal.intOrganisationId
                                .AddContactRequestInfo.nv_Language = ""
                                .AddContact()
                                ' Only a "000" from AddContact moves on to case creation. Any
                                ' other code is reported as 222.
                                If .AddContactResponseInfo.ErrorCode = "000" Then

                                    Dim intcaseTypeID As Integer
                                    Dim strautoCasePrefix As String
                                    Dim strAutoNumberFormat As String
                                    Dim strCaseNumber As String
                                    ' Errors raised while the appeal number or case is being
                                    ' prepared, such as the NoCaseTypeFound exception below, reach
                                    ' the caller as code 002 with the exception message.
                                    Try
                                        Using objCase As New torriZa.BO.BO_Case()
                                            With objCase


                                                Dim strLastCaseNumber As String = String.Empty
                                                'Get the caseTypeID
                                                If Not .getCaseTypeIDByName("appeal", objResponseAppeal.intOrganisationId) Then
                                                    Throw New Exception("NoCaseTypeFound")
                                                End If
                                                intcaseTypeID = .intCaseTypeID
                                                strautoCasePrefix = .nvAutoNumPrefix
                                                strAutoNumberFormat = .nvAutoNumFormat

                                                ' The last issued number for this case type is the
                                                ' base for the next one. An empty result means there
                                                ' is no previous number, and
                                                ' GenerateNumberFromPattern then starts from zeros.
                                                strLastCaseNumber = .getLastCaseNumberByCaseTypeId(intcaseTypeID)

                                                ' Number generation reports failure by returning
                                                ' text that starts with "ERROR" rather than by
                                                ' throwing, which is why the result is tested with
                                                ' StartsWith.
                                                strCaseNumber = GenerateNumberFromPattern(strAutoNumberFormat.ToCharArray(), strLastCaseNumber, strautoCasePrefix)

                                                If strCaseNumber.StartsWith("ERROR") Then
                                                    objResponse.ResponseCode = "224"
                                                    objResponse.ResponseLevel = "ERROR"
                                                    objResponse.ResponseMessage = "ERROR GENERATING APPEAL NUMBER"
                                                Else
                                                    objResponseAppeal.nvCaseNumber = strCaseNumber

                                                    .ConfigurableCaseRequestInfo.intTicketID = objResponseAppeal.intTicketID
                                                    .ConfigurableCaseRequestInfo.intAttendantId = objResponseAppeal.intAttendantId

                                                    .ConfigurableCaseRequestInfo.intStageID = objResponseAppeal.intStageID
                                                    .ConfigurableCaseRequestInfo.dtEventDateTime = DateTime.Now
                                                    .ConfigurableCaseRequestInfo.strNotes = objRequest.customerNotes
                                                    ' A missing UserAssignedTo setting converts to 0.
                                                    ' Non-numeric text throws FormatException and is
                                                    ' reported as 002.
                                                    .ConfigurableCaseRequestInfo.intUserAssignedTo = Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings("UserAssignedTo"))
                                                    ' The same operation id is passed to
                                                    ' getTicketDetails below, so the event type,
                                                    ' description, status and next-stage values copied
                                                    ' into the request belong to this operation.
                                                    .ConfigurableCaseRequestInfo.intOperationId = 701
                                                    .ConfigurableCaseRequestInfo.nvLocaleID = "en"

                                                    ' The case number must be copied into the request
                                                    ' before the next call, because objResponseAppeal is
                                                    ' reassigned there and its nvCaseNumber is lost.
                                                    .ConfigurableCaseRequestInfo.nvCaseNumber = objResponseAppeal.nvCaseNumber
                                                    .ConfigurableCaseRequestInfo.nvCaseDate = DateTime.Now

                                                    ' The returned Appeal holds only the event
                                                    ' parameters parsed from the operation XML. It
                                                    ' replaces the ticket lookup result, so lookup
                                                    ' fields are not available after this point.
                                                    objResponseAppeal = getTicketDetails(objResponseAppeal.intTicketID, 701)
                                                    .ConfigurableCaseRequestInfo.nvStatus = objResponseAppeal.nvStatus
                                                    .ConfigurableCaseRequestInfo.intEventTypeID = objResponseAppeal.intEventTypeID
                                                    .ConfigurableCaseRequestInfo.intEventDescID = objResponseAppeal.intEventDescID
                                                    .ConfigurableCaseRequestInfo.intNextStageID = objResponseAppeal.intNextStageID
                                                    .ConfigurableCaseRequestInfo.bitSaveStageID = objResponseAppeal.bitSaveStageID
                                                    .ConfigurableCaseRequestInfo.bitPayment = objResponseAppeal.bitPayment
                                                    .ConfigurableCaseRequestInfo.nvDesc = objResponseAppeal.nvDesc
                                                    .ConfigurableCaseRequestInfo.intCaseTypeID = intcaseTypeID


                                                    'check whether event can be raised or not
                                                    .validateEventDetailsByObjectId("0")

                                                    ' Only "003" blocks the appeal. Every other
                                                    ' ErrorCode is passed through as ResponseCode with
                                                    ' level SUCCESS, together with the appeal number
                                                    ' just generated.
                                                    If .ConfigurableCaseResponseInfo.ErrorCode = "003" Then
                                                        objResponse.ResponseCode = "223"
                                                        objResponse.ResponseLevel = "ERROR"
                                                        objResponse.ResponseMessage = "APPEAL CREATION NOT ALLOWED"
                                                    Else

                                                        ' Echoes the caller's ticket number text rather than
                                                        ' the internal ticket id.
                                                        objResponse.pvtNumber = objRequest.ticketnumber
                                                        objResponse.appealNumber = strCaseNumber

                                                        objResponse.ResponseCode = .ConfigurableCaseResponseInfo.ErrorCode
                                                        objResponse.ResponseLevel = "SUCCESS"
                                                        objResponse.ResponseMessage = .ConfigurableCaseResponseInfo.ErrorMessage

                                                    End If
                                                End If
                                            End With
                                        End Using
                                    Catch ex As Exception

                                        With objResponse
                                            .ResponseCode = "002"
                                            .ResponseLevel = "ERROR"
                                            .ResponseMessage = ex.Message
                                        End With
                                    End Try

                                Else
                                    objResponse.ResponseCode = "222"
                                    objResponse.ResponseLevel = "ERROR"
                                    objResponse.ResponseMessage = "CONTACT DETAILS NOT ADDED SUCCESSFULLY"
                                End If
                            Else
                                objResponse.ResponseCode = "223"
                                objResponse.ResponseLevel = "ERROR"
                                objResponse.ResponseMessage = "APPEAL CREATION NOT ALLOWED"
                            End If
                        Else
                            objResponse.ResponseCode = "223"
                            objResponse.ResponseLevel = "ERROR"
                            objResponse.ResponseMessage = "APPEAL CREATION NOT ALLOWED"
                        End If
                    Else
                        objResponse.ResponseCode = "111"
                        objResponse.ResponseLevel = "ERROR"
                        objResponse.ResponseMessage = "NO MATCHING TICKET FOUND IN SYSTEM"
                    End If
                Catch ex As Exception

                    ' Catches failures from the ticket lookup, both validations and the contact
                    ' insert. Failures during number generation are handled by the inner Try.
                    With objResponse
                        .ResponseCode = "002"
                        .ResponseLevel = "ERROR"
                        .ResponseMessage = ex.Message
                    End With
                End Try


            End With
            ' Written inside the Using, so the record is logged before the ticket business object
            ' is disposed.
            out.LogStr += "ResponseCode:" + objResponse.ResponseCode + " ResponseLevel:" + objResponse.ResponseLevel + " ResponseMessage:" + objResponse.ResponseMessage & vbCrLf
            WriteLogString(out.LogStr)
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' Uploads the scanned documents as byte stream
    ''' </summary>
    ''' <param name="objRequest"></param>
    ''' <returns></returns>
    ''' <remarks>Authenticates the user before construcing the soap response</remarks>
    <System.Web.Services.Protocols.SoapHeaderAttribute("Authentication")> _
    <WebMethod()> _
    Public Function UploadScannedDocuments(ByVal objRequest As UploadDocumentRequest) As UploadDocumentResponse
        ' Checks the ticket, fills the document request fields shared by every file, and then
        ' stores each non-empty attachment through BO_Object.AddDocument. The response reports how
        ' many files were saved.
        CheckAuthentication()
        Dim objResponse As New UploadDocumentResponse()
        Dim out As New OnlineAppealResponseStruct
        Dim intDocCount As Integer
        Using objBOTicket As New torriZa.BO.BO_Ticket()
            With objBOTicket
                Try
                    ' The log header is built only after this lookup. If the lookup throws, the
                    ' log record holds just the outcome line appended at the end.
                    Dim objResponseAppeal As Appeal = .getTicketDetailsForAppeal(objRequest.ticketnumber)

                    Dim objBOObj As New torriZa.BO.BO_Object()
                    out.LogStr = DateTime.Now & " : UploadScannedDocuments invoked" & vbCrLf
                    ' The TicketNumber label here records the internal intTicketID from the
                    ' lookup, not the ticket number the caller sent.
                    out.LogStr += "TicketNumber:" & objResponseAppeal.intTicketID & "; CustomerNote:" & objRequest.customerNotes & "; AttendantId:" & objResponseAppeal.intAttendantId & "; StageID:" & objResponseAppeal.intStageID & vbCrLf
                    With objBOObj
                        If objResponseAppeal.ResponseCode = "000" Then
                            ' A request with no documents list throws on Count and is reported as
                            ' 002 INTERNAL ERROR. An empty list gives 112.
                            Dim documentList As List(Of documents) = objRequest.documents

                            If documentList.Count > 0 Then

                                ' These fields are set once and shared by every document. The loop
                                ' changes only the file name and bytes between AddDocument calls.
                                .AddDocumentRequestInfo.intTicketID = objResponseAppeal.intTicketID
                                .AddDocumentRequestInfo.intAttendantID = objResponseAppeal.intAttendantId
                                .AddDocumentRequestInfo.ntxtTextDesc = objRequest.customerNotes
                                .AddDocumentRequestInfo.intStageID = objResponseAppeal.intStageID
                                .AddDocumentRequestInfo.intSourceType = 0
                                .AddDocumentRequestInfo.intOperationID = 14 ' Appeal event operation id


                                ' Reads the event parameters for operation 14, matching
                                ' intOperationID above. The result replaces the lookup object, so
                                ' ticket, attendant and stage values must be copied into the
                                ' request before this line.
                                objResponseAppeal = getTicketDetails(objResponseAppeal.intTicketID, 14)

                                .AddDocumentRequestInfo.strDescCol = objResponseAppeal.nvDesc
                                .AddDocumentRequestInfo.intEventDescID = objResponseAppeal.intEventDescID
                                .AddDocumentRequestInfo.intEventTypeID = objResponseAppeal.intEventTypeID
                                .AddDocumentRequestInfo.strStatus = objResponseAppeal.nvStatus
                                .AddDocumentRequestInfo.bitPayment = objResponseAppeal.bitPayment
                                .AddDocumentRequestInfo.intReasonID = objResponseAppeal.intReasonID
                                .AddDocumentRequestInfo.nvLocaleID = "en"

                                ' The total counts every entry, including empty ones that the loop
                                ' skips, so the message can show fewer processed than sent.
                                Dim intTotalDocCount As Integer
                                intTotalDocCount = documentList.Count
                                For count As Integer = 0 To documentList.Count - 1
                                    ' Entries with zero-length content are skipped without error,
                                    ' while a Nothing content throws and ends the whole call with
                                    ' 002. Example: three files, one empty and one rejected by
                                    ' AddDocument, give "1 out of 3 Documents processed".
                                    If documentList(count).content.Length > 0 Then 'valid file
                                        .AddDocumentRequestInfo.nvOriginalFileName = documentList(count).name
                                        .AddDocumentRequestInfo.binAttachment = documentList(count).content
                                        out.LogStr += " OriginalFileName :" + documentList(count).name & vbCrLf & vbCrLf
                                        .AddDocument()
                                        ' A failed AddDocument only leaves the counter unchanged.
                                        ' The loop continues and the overall code stays 000.
                                        If .AddDocumentResponseInfo.ErrorCode = "000" Then
                                            intDocCount += 1
                                        End If
                                    End If
                                Next

                                objResponse.pvtNumber = objRequest.ticketnumber
                                ' Reported as success even when no document was saved. Callers
                                ' must read the counts in the message.
                                objResponse.ResponseCode = "000"
                                objResponse.ResponseLevel = "SUCCESS"
                                objResponse.ResponseMessage = intDocCount.ToString() + " out of " + intTotalDocCount.ToString() + " Documents processed"
                            Else
                                objResponse.ResponseCode = "112"
                                objResponse.ResponseLevel = "ERROR"
                                objResponse.ResponseMessage = "NO DOCUMENTS FOUND"
                            End If
                        Else
                            objResponse.ResponseCode = "111"
                            objResponse.ResponseLevel = "ERROR"
                            objResponse.ResponseMessage = "NO MATCHING TICKET FOUND IN SYSTEM"
                        End If
                    End With
                Catch ex As Exception
                    With objResponse
                        .ResponseLevel = "ERROR"
                        .ResponseCode = "002"
                        .ResponseMessage = "INTERNAL ERROR"
                    End With
                End Try
            End With
            out.LogStr += "ResponseCode:" + objResponse.ResponseCode + " ResponseLevel:" + objResponse.ResponseLevel + " ResponseMessage:" + objResponse.ResponseMessage & vbCrLf
            WriteLogString(out.LogStr)
        End Using
        Return objResponse
    End Function

    ''' <summary>
    ''' Builds an Appeal holding only event settings. It loads the XML parameter block stored for
    ''' the operation id and walks each /paramBlock/param element. The first attribute is taken as
    ''' the key and the next as its value. Example: &lt;param name="intEventType" value="5"/&gt;
    ''' sets intEventTypeID to 5. Unknown keys are ignored, and keys that are absent leave the field
    ''' at its default.
    ''' </summary>
    Public Function getTicketDetails(ByVal ticketnumber As String, ByVal intOperationId As Integer) As Appeal

        Dim strXMLField As String = Nothing
        Dim objResponse As New Appeal()

        Try

            Using objBOOperations As New torriZa.BO.BO_Operations()
                ' The XML block is read per operation id from BO_Operations. The parsing below
                ' expects it to be well-formed XML with a paramBlock root.
                strXMLField = objBOOperations.getXMLFieldByOperationID(intOperationId)
            End Using

            Dim objXmlDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument()
            ' With no resolver, loading does not fetch external DTDs or entities referenced by the
            ' stored XML.
            objXmlDocument.XmlResolver = Nothing
            objXmlDocument.LoadXml(strXMLField)
            Dim objxmlNavigator As System.Xml.XPath.XPathNavigator = objXmlDocument.CreateNavigator()
            Dim objnodeItor As System.Xml.XPath.XPathNodeIterator = objxmlNavigator.Select("/paramBlock/param")
            While objnodeItor.MoveNext()
                ' The clone is moved across attributes so that the iterator's own position is not
                ' disturbed for the next MoveNext.
                Dim node As System.Xml.XPath.XPathNavigator = objnodeItor.Current.Clone()

                ' Attribute order matters: the key must be the first attribute of each param, and
                ' its value the attribute right after it.
                node.MoveToFirstAttribute()
                Dim attValue As String = node.Value

                If attValue = "intEventType" Then
                    node.MoveToNextAttribute()
                    ' Convert.ToInt32 throws on non-integer text. The exception reaches the caller
                    ' through the rethrow below.
                    objResponse.intEventTypeID = Convert.ToInt32(node.Value)
                ElseIf attValue = "intEventDesc" Then
                    node.MoveToNextAttribute()
                    objResponse.intEventDescID = Convert.ToInt32(node.Value)
                ElseIf attValue = "NextStage" Then
                    node.MoveToNextAttribute()
                    objResponse.intNextStageID = Convert.ToInt32(node.Value)
                ElseIf attValue = "bitPayment" Then
                    node.MoveToNextAttribute()
                    ' CBool accepts "True" and "False" in any case, and numeric text where
                    ' non-zero means True. Other text throws InvalidCastException.
                    objResponse.bitPayment = CBool(node.Value)
                ElseIf attValue = "ReasonType" Then
                    node.MoveToNextAttribute()
                    objResponse.intReasonID = Convert.ToInt32(node.Value)
                ElseIf attValue = "SaveStage" Then
                    node.MoveToNextAttribute()
                    objResponse.bitSaveStageID = CBool(node.Value)
                ElseIf attValue = "nvDesc" Then
                    node.MoveToNextAttribute()
                    objResponse.nvDesc = node.Value
                ElseIf attValue = "nvStatus" Then
                    node.MoveToNextAttribute()
                    objResponse.nvStatus = node.Value
                End If

            End While
        Catch ex As Exception
            ' Rethrows with the original stack trace. Callers' Catch blocks turn the exception
            ' into a 002 response.
            Throw
        End Try
        getTicketDetails = objResponse
    End Function

    ''' <summary>
    ''' In the pattern, "9" marks a digit position, "P" takes the character at the same index of
    ''' strPrefix, and any other character is copied from the current number. A current number that
    ''' fails validation is discarded, and numbering restarts as if no number had been issued.
    ''' Failures come back as text beginning "ERROR". Example: pattern "PP-9999", prefix "AP", last
    ''' "AP-0041" gives "AP-0042".
    ''' </summary>
    Public Shared Function GenerateNumberFromPattern(ByVal strPattern() As Char, ByVal strCurrentNumber As String, ByVal strPrefix As String) As String
        If Not String.Equals(strCurrentNumber, String.Empty) Then
            If (isCurrentNumberValid(strCurrentNumber, New String(strPattern), strPrefix)) Then
                Return generatePermitNumber(New String(strPattern), strCurrentNumber, strPrefix)
            Else
                Return generatePermitNumber(New String(strPattern), String.Empty, strPrefix)
            End If
        Else
            Return generatePermitNumber(New String(strPattern), strCurrentNumber, strPrefix)
        End If
    End Function
    ''' <summary>
    ''' Checks only that the lengths match and that each "9" position holds a digit. Example:
    ''' pattern "PP-9999" accepts "AP-0041" but rejects "AP-00X1" and "AP-041".
    ''' </summary>
    Private Shared Function isCurrentNumberValid(ByVal strCurrentNumber As String, ByVal strPattern As String, ByVal strPrefix As String) As Boolean
        If strCurrentNumber.Length <> strPattern.Length Then
            Return False
        End If
        For intIndex As Short = 0 To strPattern.Length - 1
            Dim ch As Char = strPattern(intIndex)
            Dim strPatternMember As String = ch.ToString().ToLower
            Select Case strPatternMember
                Case "9"
                    If Not Char.IsNumber(strCurrentNumber(intIndex)) Then
                        Return False
                    End If
            End Select
        Next
        Return True
    End Function
    Private Shared Function generatePermitNumber(ByVal strPattern As String, ByVal strCurrentNumber As String, ByVal strPrefix As String) As String
        Dim strGeneratedPermitNumber As String = String.Empty
        ' The comparison is case-insensitive, so "A" and "a" both count. Example: "P9999A" has its
        ' last "a" at index 5 after its last "9" at index 4, so it is refused. A pattern with no
        ' "a" yields -1 and always passes this check.
        If strPattern.ToLower.LastIndexOf("a") > strPattern.ToLower.LastIndexOf("9") Then
            strGeneratedPermitNumber = "ERROR - Due to the template '" & strPattern & "', the number cannot be issued as system can not generate a number that ends with a letter. Please contact your System Administrator, quoting this error."
        Else
            strGeneratedPermitNumber = PermitNumberEndsWithDigit(strPattern, strCurrentNumber, strPrefix)
        End If
        Return strGeneratedPermitNumber
    End Function
    ''' <summary>
    ''' Only the trailing run of "9"s is incremented. Earlier digit groups, literals and other
    ''' characters are copied from the current number, and "P" positions always take strPrefix
    ''' characters. Example: pattern "99-999" with "12-345" gives "12-346", keeping "12".
    ''' </summary>
    Private Shared Function PermitNumberEndsWithDigit(ByVal strPattern As String, ByVal strCurrentNumber As String, ByVal strPrefix As String) As String
        Dim strGeneratedPermitNumber As String = String.Empty
        Try
            Dim blnUseSpecifiedCurrentNumber As Boolean = False
            Dim intPatternStartIndex As Integer = 0
            Dim strPrependNumber As String
            ' With no usable previous number, a seed is built by turning every "9" into "0" and
            ' putting the prefix characters in the leading "P" positions. Example: "PP-9999" with
            ' prefix "AP" gives "AP-0000", and the increment then yields "AP-0001". The prefix
            ' must be at least as long as the run of leading "P"s, or indexing throws and the
            ' generic ERROR text is returned.
            If String.IsNullOrEmpty(strCurrentNumber) Then
                blnUseSpecifiedCurrentNumber = True
                strCurrentNumber = strPattern.Replace("9", "0")
                Dim strActualPrefix As String = String.Empty

                While strCurrentNumber(intPatternStartIndex) = "P"c
                    strActualPrefix = strActualPrefix & strPrefix(intPatternStartIndex)
                    intPatternStartIndex += 1
                End While
                strCurrentNumber = strActualPrefix & strCurrentNumber.Substring(strActualPrefix.Length)
            End If

            Dim strReturnValue As String = String.Empty
            Dim intNoOfPlaceHolder As Integer = 0

            Dim intStartIndexOfPlaceHolder As Integer = 0
            Dim blnStringPatternMatched As Boolean = False
            ' For each "9" the inner loop checks whether only "9"s follow to the end of the
            ' pattern. The first "9" for which that holds starts the trailing run. It ends the
            ' scan with intStartIndexOfPlaceHolder at its index and intNoOfPlaceHolder one less
            ' than its length.
            For intIndex As Integer = 0 To (strPattern.Length) - 1
                If strPattern(intIndex) = "9"c Then
                    intStartIndexOfPlaceHolder = intIndex
                    intNoOfPlaceHolder = 0
                    Dim intPatternIndex As Integer
                    ' If this is the last character of the pattern, the loop body never runs and
                    ' intPatternIndex equals the pattern length, so a single trailing "9" also
                    ' counts as a match.
                    For intPatternIndex = intIndex + 1 To (strPattern.Length) - 1
                        If strPattern(intPatternIndex) = "9"c Then
                            intNoOfPlaceHolder += 1
                            Continue For
                        End If
                        intStartIndexOfPlaceHolder = 0
                        intNoOfPlaceHolder = 0
                        Exit For
                    Next
                    If intPatternIndex = strPattern.Length Then
                        blnStringPatternMatched = True
                        Exit For
                    Else
                        intStartIndexOfPlaceHolder = 0
                        intNoOfPlaceHolder = 0
                    End If
                    ' A "9" outside the trailing run keeps the current number's digit unchanged.
                    strReturnValue = strReturnValue & strCurrentNumber(intIndex)
                    Continue For
                End If
                If strPattern(intIndex) = "P"c Then
                    strReturnValue = strReturnValue & strPrefix(intIndex)
                    Continue For
                End If
                strReturnValue = strReturnValue & strCurrentNumber(intIndex)
            Next

            ' Without a trailing run of "9"s, for example a pattern ending in "-", no number can
            ' be produced and the third error text is returned.
            If blnStringPatternMatched Then
                ' The whole trailing run of the current number is parsed and incremented.
                ' Non-digits raise FormatException, which is mapped to the mismatch message.
                ' Values above Integer.MaxValue raise OverflowException, which is reported through
                ' the generic ERROR branch.
                strPrependNumber = (Integer.Parse(strCurrentNumber.Substring(intStartIndexOfPlaceHolder)) + 1).ToString()
                Dim intNewNumberLength As Integer = strPrependNumber.PadLeft(intNoOfPlaceHolder + 1, "0"c).Length
                Dim intCurrentNumberLength As Integer = strPattern.Substring(intStartIndexOfPlaceHolder).Length
                ' Detects that the run is exhausted. Example: "AP-9999" increments to 10000, which
                ' pads to five characters against a four-character run, so the "no available
                ' numbers" error is returned.
                If intNewNumberLength > intCurrentNumberLength Then
                    strGeneratedPermitNumber = "ERROR - Due to the template '" & strPattern & "’, the number cannot be issued as no available numbers remain. Unfortunately no further action is possible until the template is updated or other appropriate action taken. Please contact your System Administrator, quoting this error."
                    Return strGeneratedPermitNumber
                End If
                ' Example: strReturnValue "AP-" plus 42 padded to the four-digit run gives
                ' "AP-0042".
                strGeneratedPermitNumber = strReturnValue & strPrependNumber.PadLeft(intNoOfPlaceHolder + 1, "0"c)
            Else
                strGeneratedPermitNumber = "ERROR - Due to the template '" & strPattern & "’, the number cannot be issued as system can not generate the next permit number. Unfortunately no further action is possible until the template is updated or other appropriate action taken. Please contact your System Administrator, quoting this error."
            End If
        Catch ex As Exception
            ' FormatException gets its own message. Every other exception returns "ERROR - "
            ' followed by its message, which keeps the StartsWith("ERROR") test in InitiateAppeal
            ' valid.
            If TypeOf ex Is FormatException Then
                strGeneratedPermitNumber = "ERROR - Number can not be autogenerated as the current number and the number pattern for this organization is mismatching. Please contact your System Administrator, quoting this error."
            Else
                strGeneratedPermitNumber = "ERROR - " & ex.Message
            End If
        End Try
        Return strGeneratedPermitNumber
    End Function

    ''' <summary>
    ''' Builds a Root XML fragment with each argument in its own element, one element per line.
    ''' Values are inserted as given through String.Format, so each must already be valid XML
    ''' element text. amount defaults to "0" when omitted.
    ''' </summary>
    Public Shared Function formatInfoCommRequest(ByVal uid As String, ByVal operation As String, ByVal UserID As Integer, ByVal cardNo As String, ByVal phone As String, ByVal cvc As String, ByVal expiry As String, ByVal emirateid As String, Optional ByVal amount As String = "0") As String

        Dim logWriter As System.Text.StringBuilder = New System.Text.StringBuilder()
        logWriter.AppendLine("<Root>")
        logWriter.AppendLine(String.Format("<RType>Request</RType>"))
        logWriter.AppendLine(String.Format("<Type>{0}</Type>", operation))
        logWriter.AppendLine(String.Format("<UID>{0}</UID>", uid))
        logWriter.AppendLine(String.Format("<UserID>{0}</UserID>", UserID))
        logWriter.AppendLine(String.Format("<CARDNumber>{0}</CARDNumber>", cardNo))
        logWriter.AppendLine(String.Format("<Phone>{0}</Phone>", phone))
        logWriter.AppendLine(String.Format("<CVC>{0}</CVC>", cvc))
        logWriter.AppendLine(String.Format("<EXPIRY>{0}</EXPIRY>", expiry))
        logWriter.AppendLine(String.Format("<EmirateID>{0}</EmirateID>", emirateid))
        logWriter.AppendLine(String.Format("<Amount>{0}</Amount>", amount))

        logWriter.AppendLine(String.Format("</Root>"))
        Return logWriter.ToString()
    End Function
    ''' <summary>
    ''' Holds the named mutex created on each WriteLogString call. Because it is named, it is shared
    ''' by every process on the machine, not just this instance.
    ''' </summary>
    Dim mut As System.Threading.Mutex
    Private Sub WriteLogString(ByVal logString As String)
        ' Every instance and process that uses this name shares one system mutex, which keeps log
        ' records from interleaving in the file.
        mut = New System.Threading.Mutex(False, "MyMutexTeldelioOnlineAppeal")
        If OnlineAppealWSloggingOn Then
            mut.WaitOne()
            Try
                ' FileMode.Append creates the file if it is missing. Open or write errors are
                ' swallowed, so logging can never change a web method's response.
                Using fs As FileStream = New FileStream(OnlineAppealWSlogFileName, FileMode.Append, FileAccess.Write, FileShare.Write)
                    ' A dashed line ends each record, marking where one call's log entries stop.
                    logString += "---------------------------------------------------------------" + vbCrLf
                    AddText(fs, logString)
                    fs.Flush()
                    fs.Close()
                End Using
            Catch ex As Exception
                'Ignore critical exception
            End Try
            ' Released after the Try, so the mutex is freed even when the file write fails.
            mut.ReleaseMutex()
            mut.Dispose()
        End If
    End Sub
    Private Sub AddText(ByVal fs As FileStream, ByVal value As String)
        ' The BOM flag affects only GetPreamble, not GetBytes, so each record is appended without
        ' a byte order mark.
        Dim info As Byte() = New UTF8Encoding(True).GetBytes(value)
        fs.Write(info, 0, info.Length)
    End Sub
    ''' <summary>
    ''' Serializes a PayTicketRequest wrapper around the request to a new XML file in the
    ''' reprocessing folder and returns the file's full path. All errors are swallowed: a failure
    ''' before the path is built returns an empty string, and a later failure still returns the
    ''' computed path.
    ''' </summary>
    Private Function save(ByVal request As PayCPMSTicketRequest) As String
        Dim completeFilePath As String = [String].Empty
        Dim fileName As String
        Try


            Dim folderPath As String = CStr(Application("OnlineAppealReprocessingFolder"))

            ' The folder path is cached in application state. The config read and directory
            ' creation happen only when the cache is empty, so later calls assume the folder
            ' already exists.
            If IsNothing(folderPath) Then
                Dim appReader As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader()
                ' GetValue throws when the key is missing from appSettings. The outer Catch then
                ' leaves the empty path to be returned.
                Application("OnlineAppealReprocessingFolder") = appReader.GetValue("OnlineAppealReprocessingFolder", GetType([String]))
                folderPath = CStr(Application("OnlineAppealReprocessingFolder"))

                If Not Directory.Exists(folderPath) Then
                    Directory.CreateDirectory(folderPath)
                End If
            End If
            ' The random file name keeps several saves for the same ticket from overwriting one
            ' another.
            fileName = request.TicketNumber & Path.GetRandomFileName() & ".xml"
            completeFilePath = Path.Combine(folderPath, fileName)

            Dim write As New PayTicketRequest(request)

            Using writer As New StreamWriter(completeFilePath)
                ' The serializer is built from the wrapper's runtime type, so the XML reflects
                ' PayTicketRequest rather than the incoming request type.
                Dim x As Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(write.[GetType]())
                x.Serialize(writer, write)
                writer.Close()
            End Using
        Catch ex As Exception
        End Try
        Return completeFilePath
    End Function

End Class
