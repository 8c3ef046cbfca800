''' <summary>
''' What BO_Case.ConfigurableCase sends to GTKT_SP_ConfigurableCase. With no intEventTypeID the event,
''' next stage and status come from the operation's own paramBlock.
''' </summary>
Public Class ConfigurableCaseRequestInfo
    ''' <summary>
    ''' Integer and Boolean properties can't be Nothing, so any the caller leaves unset are sent as
    ''' 0 or False. An unset intEventTypeID therefore reads as 0.
    ''' </summary>
    Public Property intAttendantId As Integer
    Public Property intTicketID As Integer
    Public Property intUserAssignedTo As Integer
    Public Property intStageID As Integer
    Public Property dtEventDateTime As Date
    Public Property strNotes As String
    Public Property intReasonID As Integer
    Public Property nvStatus As String
    Public Property nvDesc As String
    Public Property intEventTypeID As Integer
    Public Property intEventDescID As Integer
    Public Property intNextStageID As Integer
    Public Property bitSaveStageID As Boolean
    Public Property intOperationId As Integer
    Public Property bitPayment As Boolean
    Public Property nvLocaleID As String
    Public Property nvCaseNumber As String
    ''' <summary>
    ''' This is the only nullable property, so a case date can be absent, while an unset
    ''' dtEventDateTime holds DateTime.MinValue.
    ''' </summary>
    Public Property nvCaseDate As Date?
    Public Property intCaseTypeID As Integer
    Public Property intContactID As Integer
End Class

Public Class ConfigurableCaseResponseInfo
    <XmlElement("ErrorCode")> _
    Public Property ErrorCode As String = ""
    <XmlElement("ErrorMessage")> _
    Public Property ErrorMessage As String = ""
End Class

''' <summary>
''' The response of a configured action on a ticket, filled by BO_Case.ConfigurableCase.
''' </summary>
<XmlRoot("configurableActionResponseInfo")> _
Public Class configurableActionResponseInfo
    Inherits ConfigurableCaseResponseInfo
End Class

''' <summary>
''' The appellant's contact, stored by BO_Ticket.AddContact under GTKT_SP_Contact's parameter names.
''' </summary>
Public Class AddContactRequestInfo
    ''' <summary>
    ''' Strings default to Nothing and Integers to 0, so a contact built with only some fields set
    ''' passes Nothing or 0 for the rest to BO_Ticket.AddContact.
    ''' </summary>
    Public Property intAttendantID As Integer
    Public Property intTicketID As Integer
    Public Property intContactCategoryID As Integer
    Public Property nvSalutation As String
    Public Property nvFirstName As String
    Public Property nvSurName As String
    Public Property nvAddressLine1 As String
    Public Property nvAddressLine2 As String
    Public Property nvAddressLine3 As String
    Public Property nvAddressLine4 As String
    Public Property nvAddressLine5 As String
    Public Property nvPostCode As String
    Public Property nvCountry As String
    Public Property nvEmail As String
    Public Property nvPhoneNo As String
    Public Property nvMobileNo As String
    Public Property nvComment As String
    Public Property ntxtNotes As String
    Public Property nv_BusinessName As String
    Public Property nv_HouseNumberName As String
    Public Property nv_StreetName As String
    Public Property nv_FlatNumberName As String
    Public Property nv_FlatAptType As String
    Public Property int_SourceType As Integer
    Public Property nvLocaleID As String
    Public Property intContactId As Integer
    Public Property intOrganizationId As Integer
    Public Property nv_Language As String
End Class

Public Class AddContactResponseInfo
    ''' <summary>
    ''' Unlike ConfigurableCaseResponseInfo, these start as Nothing, so a caller must allow for a
    ''' Nothing ErrorCode.
    ''' </summary>
    Public Property ErrorCode As String
    Public Property ErrorMessage As String
End Class

''' <summary>
''' A document for BO_Object.AddDocument, under GTKT_SP_Document's parameter names.
''' </summary>
Public Class AddDocumentRequestInfo
    Public Property intTicketID As Integer
    Public Property intAttendantID As Integer
    Public Property ntxtTextDesc As String
    Public Property intStageID As Integer
    Public Property intSourceType As Integer
    Public Property intOperationID As Integer
    Public Property strDescCol As String
    ''' <summary>
    ''' intEventDescID, intEventTypeID, intStageID and intOperationID share their names with fields
    ''' of ConfigurableCaseRequestInfo.
    ''' </summary>
    Public Property intEventDescID As Integer
    Public Property intEventTypeID As Integer
    Public Property strStatus As String
    Public Property bitPayment As Boolean
    Public Property intReasonID As Integer
    Public Property nvLocaleID As String
    Public Property nvOriginalFileName As String
    ''' <summary>
    ''' The attachment is carried as a String rather than a byte array, with nvOriginalFileName
    ''' beside it.
    ''' </summary>
    Public Property binAttachment As String
End Class

Public Class AddDocumentResponseInfo
    Public Property ErrorCode As String
End Class

<XmlRoot("GetPhotographRequest")> _
Public Class GetPhotographRequest
    ''' <summary>
    ''' This name is lower-case, so the XML element must be sent as ticketnumber.
    ''' </summary>
    Public Property ticketnumber As String
End Class

<XmlRoot("GetPhotographResponse")> _
Public Class GetPhotographResponse
    ''' <summary>
    ''' This class declares the response trio itself instead of inheriting CPMSResponse, so a change
    ''' to that class does not reach this one.
    ''' </summary>
    Public Property ResponseCode As String
    Public Property ResponseLevel As String
    Public Property ResponseMessage As String
    ''' <summary>
    ''' The list is created up front, so photographs is a list, possibly empty, rather than Nothing
    ''' on a new response.
    ''' </summary>
    Public Property photographs As New List(Of documents)
End Class
