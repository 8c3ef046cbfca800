' Holds the XML data records for the online PVT flow: searching for a ticket, lodging an appeal
' with contact details, uploading supporting documents, and an appeal record with stage, event and
' case fields. Each type only stores get/set properties and has no logic, so the XML shape comes
' entirely from property names and XmlRoot names. Several roots differ from their class names; for
' example, SearchPVTTicketRequest is written as SearchPVTRequest and documents as document. The
' response classes share a ResponseCode, ResponseLevel and ResponseMessage trio for reporting the
' outcome.
Imports System.Xml.Serialization

''' <summary>
''' XmlRoot names the element only when this object is the root of the XML. When the object is
''' nested as a property, the property's name is used instead.
''' </summary>
<XmlRoot("SearchPVTRequest")> _
Public Class SearchPVTTicketRequest

    ''' <summary>
    ''' All search keys are kept as text, and this class neither validates nor parses them.
    ''' </summary>
    Public Property regNumber() As String

        Get
            Return _regNumber
        End Get
        Set(ByVal value As String)
            _regNumber = value
        End Set
    End Property
    Private _regNumber As String

    ''' <summary>
    ''' Any of regNumber, ticketnumber and offenceDate can be left as Nothing; this class does not
    ''' require any of them.
    ''' </summary>
    Public Property ticketnumber() As String

        Get
            Return _ticketnumber
        End Get
        Set(ByVal value As String)
            _ticketnumber = value
        End Set
    End Property
    Private _ticketnumber As String

    ''' <summary>
    ''' offenceDate is a String, so the date arrives in whatever format the caller sends and is not
    ''' checked as a date here.
    ''' </summary>
    Public Property offenceDate() As String

        Get
            Return _offenceDate
        End Get
        Set(ByVal value As String)
            _offenceDate = value
        End Set
    End Property
    Private _offenceDate As String

    ''' <summary>
    ''' language and Locale are stored separately, and this class does not reconcile them.
    ''' </summary>
    Public Property language() As String

        Get
            Return _language
        End Get
        Set(ByVal value As String)
            _language = value
        End Set
    End Property
    Private _language As String

    ''' <summary>
    ''' A closed PVT is found only when IncludeClosed is set.
    ''' </summary>
    Public Property IncludeClosed As Boolean

    ''' <summary>
    ''' Locale is an auto-property, unlike the hand-written properties above; both forms serialise
    ''' the same way.
    ''' </summary>
    Public Property Locale As String

End Class

''' <summary>
''' Combines the outcome trio with details of the found ticket. String fields that are never
''' assigned stay Nothing, and XmlSerializer leaves them out of the XML.
''' </summary>
<XmlRoot("SearchPVTResponse")> _
Public Class SearchPVTTicketResponse

    ''' <summary>
    ''' Only the property names appear in the XML; the str-prefixed backing fields are private and
    ''' never serialised.
    ''' </summary>
    Public Property ResponseCode As String
        Get
            Return _strResponseCode
        End Get
        Set(value As String)
            _strResponseCode = value
        End Set
    End Property
    Private _strResponseCode As String

    Public Property ResponseLevel As String
        Get
            Return _strResponseLevel
        End Get
        Set(value As String)
            _strResponseLevel = value
        End Set
    End Property
    Private _strResponseLevel As String

    Public Property ResponseMessage As String
        Get
            Return _strResponseMessage
        End Get
        Set(value As String)
            _strResponseMessage = value
        End Set
    End Property
    Private _strResponseMessage As String

    Public Property regNumber() As String

        Get
            Return _regNumber
        End Get
        Set(ByVal value As String)
            _regNumber = value
        End Set
    End Property
    Private _regNumber As String

    Public Property ticketnumber() As String

        Get
            Return _ticketnumber
        End Get
        Set(ByVal value As String)
            _ticketnumber = value
        End Set
    End Property
    Private _ticketnumber As String

    ''' <summary>
    ''' amount is text, not Decimal, so this class applies no number format or rounding.
    ''' </summary>
    Public Property amount() As String

        Get
            Return _amount
        End Get
        Set(ByVal value As String)
            _amount = value
        End Set
    End Property
    Private _amount As String

    Public Property location() As String

        Get
            Return _location
        End Get
        Set(ByVal value As String)
            _location = value
        End Set
    End Property
    Private _location As String

    ''' <summary>
    ''' issueDate and FixedChargeNoticeDate are Date values, so XmlSerializer always writes them; if
    ''' never assigned, they serialise as Date.MinValue.
    ''' </summary>
    Public Property issueDate() As Date

        Get
            Return _issueDate
        End Get
        Set(ByVal value As Date)
            _issueDate = value
        End Set
    End Property
    Private _issueDate As Date

    Public Property offencedesc() As String

        Get
            Return _offencedesc
        End Get
        Set(ByVal value As String)
            _offencedesc = value
        End Set
    End Property
    Private _offencedesc As String

    Public Property stage() As String

        Get
            Return _stage
        End Get
        Set(ByVal value As String)
            _stage = value
        End Set
    End Property
    Private _stage As String

    ''' <summary>
    ''' message is separate from ResponseMessage, and the two are stored independently.
    ''' </summary>
    Public Property message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property
    Private _message As String

    Public Property FixedChargeNoticeDate() As Date
        Get
            Return _FixedChargeNoticeDate
        End Get
        Set(ByVal value As Date)
            _FixedChargeNoticeDate = value
        End Set
    End Property
    Private _FixedChargeNoticeDate As Date

End Class

''' <summary>
''' The appeal a customer lodges online: free-text notes, the number of the ticket being appealed,
''' and the customer's contact details.
''' </summary>
<XmlRoot("AppealRequest")> _
Public Class AppealRequest


    ''' <summary>
    ''' customerNotes is free text, and no length limit is applied here.
    ''' </summary>
    Public Property customerNotes() As String

        Get
            Return _customerNotes
        End Get
        Set(ByVal value As String)
            _customerNotes = value
        End Set
    End Property
    Private _customerNotes As String

    Public Property ticketnumber() As String

        Get
            Return _ticketnumber
        End Get
        Set(ByVal value As String)
            _ticketnumber = value
        End Set
    End Property
    Private _ticketnumber As String

    Public Property contactDetails() As contactDetails

        Get
            Return _contactDetails
        End Get
        Set(ByVal value As contactDetails)
            _contactDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Declared with Dim, so the field is private. It starts as a new contactDetails, so
    ''' contactDetails is never Nothing unless a caller sets it so; an incoming AppealRequest
    ''' without a contactDetails element keeps this empty instance.
    ''' </summary>
    Dim _contactDetails As New contactDetails

End Class

''' <summary>
''' Every contact and address field, including PersonType, is a string with no format rules applied.
''' </summary>
<XmlRoot("contactDetails")> _
Public Class contactDetails


    Public Property firstName() As String

        Get
            Return _firstName
        End Get
        Set(ByVal value As String)
            _firstName = value
        End Set
    End Property
    Private _firstName As String

    Public Property lastName() As String

        Get
            Return _lastName
        End Get
        Set(ByVal value As String)
            _lastName = value
        End Set
    End Property
    Private _lastName As String

    Public Property aptNumber() As String

        Get
            Return _aptNumber
        End Get
        Set(ByVal value As String)
            _aptNumber = value
        End Set
    End Property
    Private _aptNumber As String

    Public Property houseNumber() As String

        Get
            Return _houseNumber
        End Get
        Set(ByVal value As String)
            _houseNumber = value
        End Set
    End Property
    Private _houseNumber As String

    Public Property streetName() As String

        Get
            Return _streetName
        End Get
        Set(ByVal value As String)
            _streetName = value
        End Set
    End Property
    Private _streetName As String

    ''' <summary>
    ''' address1 and address2 sit alongside aptNumber, houseNumber and streetName, and the class
    ''' does not relate or combine any of them.
    ''' </summary>
    Public Property address1() As String

        Get
            Return _address1
        End Get
        Set(ByVal value As String)
            _address1 = value
        End Set
    End Property
    Private _address1 As String

    Public Property address2() As String

        Get
            Return _address2
        End Get
        Set(ByVal value As String)
            _address2 = value
        End Set
    End Property
    Private _address2 As String

    Public Property postCode() As String

        Get
            Return _postCode
        End Get
        Set(ByVal value As String)
            _postCode = value
        End Set
    End Property
    Private _postCode As String

    Public Property phoneNumber() As String

        Get
            Return _phoneNumber
        End Get
        Set(ByVal value As String)
            _phoneNumber = value
        End Set
    End Property
    Private _phoneNumber As String

    Public Property email() As String

        Get
            Return _email
        End Get
        Set(ByVal value As String)
            _email = value
        End Set
    End Property
    Private _email As String

    Public Property mobileNumber() As String

        Get
            Return _mobileNumber
        End Get
        Set(ByVal value As String)
            _mobileNumber = value
        End Set
    End Property
    Private _mobileNumber As String

    ''' <summary>
    ''' PersonType is also text, so any value a caller sends is kept as given.
    ''' </summary>
    Public Property PersonType() As String

        Get
            Return _PersonType
        End Get
        Set(ByVal value As String)
            _PersonType = value
        End Set
    End Property
    Private _PersonType As String
End Class

''' <summary>
''' Reply to an appeal request, carrying the outcome trio and the PVT and appeal numbers, all as
''' text.
''' </summary>
<XmlRoot("AppealResponse")> _
Public Class AppealResponse
    Public Property ResponseCode() As String
        Get
            Return _strResponseCode
        End Get
        Set(value As String)
            _strResponseCode = value
        End Set
    End Property
    Private _strResponseCode As String

    Public Property ResponseLevel() As String
        Get
            Return _strResponseLevel
        End Get
        Set(value As String)
            _strResponseLevel = value
        End Set
    End Property
    Private _strResponseLevel As String

    Public Property ResponseMessage() As String
        Get
            Return _strResponseMessage
        End Get
        Set(value As String)
            _strResponseMessage = value
        End Set
    End Property
    Private _strResponseMessage As String

    Public Property pvtNumber() As String
        Get
            Return _pvtNumber
        End Get
        Set(value As String)
            _pvtNumber = value
        End Set
    End Property
    Private _pvtNumber As String

    Public Property appealNumber() As String
        Get
            Return _appealNumber
        End Get
        Set(value As String)
            _appealNumber = value
        End Set
    End Property
    Private _appealNumber As String

End Class

''' <summary>
''' Gathers the identifiers, notes, status and case fields for one appeal together with its own
''' outcome trio. With no XmlElement attributes, each element name is its property name.
''' </summary>
<XmlRoot("Appeal")> _
Public Class Appeal


    Public Property bitSaveStageID() As Boolean
        Get
            Return _bitSaveStageID
        End Get
        Set(value As Boolean)
            _bitSaveStageID = value
        End Set
    End Property
    Private _bitSaveStageID As Boolean

    ''' <summary>
    ''' Integer identifiers default to 0 when unset, and a consumer cannot tell that apart from an
    ''' explicit 0.
    ''' </summary>
    Public Property intOrganisationId() As Integer
        Get
            Return _intOrganisationId
        End Get
        Set(value As Integer)
            _intOrganisationId = value
        End Set
    End Property
    Private _intOrganisationId As Integer


    ''' <summary>
    ''' Appeal holds the outcome trio alongside its input fields, so one object can carry both.
    ''' </summary>
    Public Property ResponseCode() As String
        Get
            Return _strResponseCode
        End Get
        Set(value As String)
            _strResponseCode = value
        End Set
    End Property
    Private _strResponseCode As String

    Public Property ResponseLevel() As String
        Get
            Return _strResponseLevel
        End Get
        Set(value As String)
            _strResponseLevel = value
        End Set
    End Property
    Private _strResponseLevel As String

    Public Property ResponseMessage() As String
        Get
            Return _strResponseMessage
        End Get
        Set(value As String)
            _strResponseMessage = value
        End Set
    End Property
    Private _strResponseMessage As String

    Public Property intAttendantId() As Integer
        Get
            Return _intAttendantId
        End Get
        Set(value As Integer)
            _intAttendantId = value
        End Set
    End Property
    Private _intAttendantId As Integer

    Public Property intStageID() As Integer
        Get
            Return _intStageID
        End Get
        Set(value As Integer)
            _intStageID = value
        End Set
    End Property
    Private _intStageID As Integer

    Public Property intTicketID() As Integer
        Get
            Return _intTicketID
        End Get
        Set(value As Integer)
            _intTicketID = value
        End Set
    End Property
    Private _intTicketID As Integer

    Public Property intUserAssignedTo() As Integer
        Get
            Return _intUserAssignedTo
        End Get
        Set(value As Integer)
            _intUserAssignedTo = value
        End Set
    End Property
    Private _intUserAssignedTo As Integer

    Public Property intReasonID() As Integer
        Get
            Return _intReasonID
        End Get
        Set(value As Integer)
            _intReasonID = value
        End Set
    End Property
    Private _intReasonID As Integer

    Public Property intEventTypeID() As Integer
        Get
            Return _intEventTypeID
        End Get
        Set(value As Integer)
            _intEventTypeID = value
        End Set
    End Property
    Private _intEventTypeID As Integer

    Public Property intEventDescID() As Integer
        Get
            Return _intEventDescID
        End Get
        Set(value As Integer)
            _intEventDescID = value
        End Set
    End Property
    Private _intEventDescID As Integer

    ''' <summary>
    ''' intStageID and intNextStageID are separate integers; nothing here checks that the next stage
    ''' differs from the current one.
    ''' </summary>
    Public Property intNextStageID() As Integer
        Get
            Return _intNextStageID
        End Get
        Set(value As Integer)
            _intNextStageID = value
        End Set
    End Property
    Private _intNextStageID As Integer

    Public Property intOperationId() As Integer
        Get
            Return _intOperationId
        End Get
        Set(value As Integer)
            _intOperationId = value
        End Set
    End Property
    Private _intOperationId As Integer

    Public Property intContactID() As Integer
        Get
            Return _intContactID
        End Get
        Set(value As Integer)
            _intContactID = value
        End Set
    End Property
    Private _intContactID As Integer

    ''' <summary>
    ''' dtEventDateTime is held as a String rather than a Date, so its format is whatever the setter
    ''' is given.
    ''' </summary>
    Public Property dtEventDateTime() As String
        Get
            Return _dtEventDateTime
        End Get
        Set(value As String)
            _dtEventDateTime = value
        End Set
    End Property
    Private _dtEventDateTime As String

    Public Property strNotes() As String
        Get
            Return _strNotes
        End Get
        Set(value As String)
            _strNotes = value
        End Set
    End Property
    Private _strNotes As String

    Public Property nvStatus() As String
        Get
            Return _nvStatus
        End Get
        Set(value As String)
            _nvStatus = value
        End Set
    End Property
    Private _nvStatus As String

    Public Property nvDesc() As String
        Get
            Return _nvDesc
        End Get
        Set(value As String)
            _nvDesc = value
        End Set
    End Property
    Private _nvDesc As String

    ''' <summary>
    ''' bitPayment, like bitSaveStageID, is False when it is never set or is absent from the XML.
    ''' </summary>
    Public Property bitPayment() As Boolean
        Get
            Return _bitPayment
        End Get
        Set(value As Boolean)
            _bitPayment = value
        End Set
    End Property
    Private _bitPayment As Boolean

    Public Property nvLocaleID() As String
        Get
            Return _nvLocaleID
        End Get
        Set(value As String)
            _nvLocaleID = value
        End Set
    End Property
    Private _nvLocaleID As String

    Public Property nvCaseNumber() As String
        Get
            Return _nvCaseNumber
        End Get
        Set(value As String)
            _nvCaseNumber = value
        End Set
    End Property
    Private _nvCaseNumber As String

    ''' <summary>
    ''' nvCaseDate is also text; neither it nor nvCaseNumber is parsed or checked here.
    ''' </summary>
    Public Property nvCaseDate() As String
        Get
            Return _nvCaseDate
        End Get
        Set(value As String)
            _nvCaseDate = value
        End Set
    End Property
    Private _nvCaseDate As String

End Class

''' <summary>
''' Carries documents for one ticket together with optional customer notes.
''' </summary>
<XmlRoot("UploadDocumentRequest")> _
Public Class UploadDocumentRequest
    Public Property ticketnumber() As String

        Get
            Return _ticketnumber
        End Get
        Set(ByVal value As String)
            _ticketnumber = value
        End Set
    End Property
    Private _ticketnumber As String

    ''' <summary>
    ''' These customerNotes are separate from the notes on AppealRequest; the upload carries its
    ''' own.
    ''' </summary>
    Public Property customerNotes() As String

        Get
            Return _customerNotes
        End Get
        Set(ByVal value As String)
            _customerNotes = value
        End Set
    End Property
    Private _customerNotes As String

    Public Property documents() As List(Of documents)
        Get
            Return _documents
        End Get
        Set(ByVal value As List(Of documents))
            _documents = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list, so documents is not Nothing on a fresh request. XmlSerializer adds
    ''' incoming items to this list, and a request with no documents leaves it empty.
    ''' </summary>
    Private _documents As New List(Of documents)
End Class

''' <summary>
''' Reply to an upload: the outcome trio plus the PVT number, with no result for each document.
''' </summary>
<XmlRoot("UploadDocumentResponse")> _
Public Class UploadDocumentResponse
    Public Property ResponseCode() As String
        Get
            Return _strResponseCode
        End Get
        Set(value As String)
            _strResponseCode = value
        End Set
    End Property
    Private _strResponseCode As String

    Public Property ResponseLevel() As String
        Get
            Return _strResponseLevel
        End Get
        Set(value As String)
            _strResponseLevel = value
        End Set
    End Property
    Private _strResponseLevel As String

    Public Property ResponseMessage() As String
        Get
            Return _strResponseMessage
        End Get
        Set(value As String)
            _strResponseMessage = value
        End Set
    End Property
    Private _strResponseMessage As String

    ''' <summary>
    ''' pvtNumber is text, like the ticketnumber the request was sent with.
    ''' </summary>
    Public Property pvtNumber() As String
        Get
            Return _pvtNumber
        End Get
        Set(value As String)
            _pvtNumber = value
        End Set
    End Property
    Private _pvtNumber As String
End Class

''' <summary>
''' Named documents in code but written as document when serialised as the root.
''' </summary>
<XmlRoot("document")> _
Public Class documents
    Public Property name() As String

        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Private _name As String

    ''' <summary>
    ''' type is free text, and nothing here limits it to known values.
    ''' </summary>
    Public Property type() As String

        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property
    Private _type As String

    ''' <summary>
    ''' content is a String, so any binary file must reach this class already encoded as text.
    ''' </summary>
    Public Property content() As String

        Get
            Return _content
        End Get
        Set(ByVal value As String)
            _content = value
        End Set
    End Property
    Private _content As String

End Class

''' <summary>
''' A value type: assigning or returning it copies LogStr and the reference in ObjRes, so both
''' copies point at the same AppealResponse object.
''' </summary>
Public Structure OnlineAppealResponseStruct
    Public Property LogStr() As String
        Get
            Return logString
        End Get
        Set(value As String)
            logString = value
        End Set
    End Property
    Private logString As String
    Public Property ObjRes() As AppealResponse
        Get
            Return objResponse
        End Get
        Set(value As AppealResponse)
            objResponse = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to Nothing, so a new structure carries no response until ObjRes is set.
    ''' </summary>
    Private objResponse As AppealResponse
End Structure
