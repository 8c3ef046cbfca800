' Declares the request and response records for the allow-additional-days operation. Both are
' serialised with element names fixed by XmlElement.
Imports Microsoft.VisualBasic
Imports System.Xml.Serialization

<XmlRoot("allowAdditionalDaysRequestInfo")> _
Public Class allowAdditionalDaysRequestInfo
    Public Sub New()

    End Sub
    <XmlElement("intTicketID")> _
    Public Property intTicketID() As Integer
    <XmlElement("dtNextStageDate")> _
    Public Property dtNextStageDate() As Date
    <XmlElement("ntxtNotes")> _
    Public Property ntxtNotes() As String
    <XmlElement("intAttendantID")> _
    Public Property intAttendantID() As Integer
    <XmlElement("dtEventDateTime")> _
    Public Property dtEventDateTime() As Date
    <XmlElement("intStageID")> _
    Public Property intStageID() As Integer
    <XmlElement("intNoOfDays")> _
    Public Property intNoOfDays() As Integer
    ''' <summary>
    ''' Carries the next stage date as text alongside the Date-typed dtNextStageDate. They are two
    ''' separate values, and nothing here keeps them in step.
    ''' </summary>
    <XmlElement("nvNextStageDate")> _
    Public Property nvNextStageDate() As String
    <XmlElement("intReasonID")> _
    Public Property intReasonID() As Integer
    <XmlElement("intAssignedTo")> _
    Public Property intAssignedTo() As Integer
    <XmlElement("nvLocaleID")> _
    Public Property nvLocaleID() As String
End Class

<XmlRoot("allowAdditionalDaysResponseInfo")> _
Public Class allowAdditionalDaysResponseInfo
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Unlike the removal-stage response, these properties start as Nothing, so XmlSerializer
    ''' leaves their elements out when they are never set.
    ''' </summary>
    <XmlElement("ErrorCode")> _
    Public Property ErrorCode() As String

    <XmlElement("ErrorMessage")> _
    Public Property ErrorMessage() As String


End Class
