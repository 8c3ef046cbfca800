Imports torriZa.DAL
Imports System.Data.SqlClient


Namespace BO
#Region "Class Case"
''' <summary>
''' Runs case-related stored procedures for one request. Most methods read their input from
''' ConfigurableCaseRequestInfo and report the outcome by setting ErrorCode and ErrorMessage on
''' ConfigurableCaseResponseInfo instead of returning a value, so a caller fills the request, calls
''' a method, then reads the response.
''' </summary>
Public Class BO_Case
    Implements IDisposable

    ''' <summary>
    ''' Input for ConfigurableCase and the two validate subs; it is created empty for each instance,
    ''' so callers may fill its fields in place or replace it through the property.
    ''' </summary>
    Private _ConfigurableCaseRequestInfo As New ConfigurableCaseRequestInfo
    ''' <summary>
    ''' Written by ConfigurableCase, validateEventDetailsByObjectId and validateEvent. It is never
    ''' reset between calls, so a reused instance keeps the previous code and message until the next
    ''' write.
    ''' </summary>
    Private _ConfigurableCaseResponseInfo As New ConfigurableCaseResponseInfo

    ''' <summary>
    ''' Shared across all instances, so the SyncLock in the two validate subs serializes those calls
    ''' across every request in this process, not just per object.
    ''' </summary>
    Private Shared _AppealAddLock As New Object

    ''' <summary>
    ''' Filled only by getCaseTypeIDByName from the matched case-type row, together with
    ''' intCaseTypeID; when no row matches, all three keep whatever values they already had.
    ''' </summary>
    Private _nvAutoNumFormat As String
    Private _nvAutoNumPrefix As String
    Private _intCaseTypeID As Integer

    Property ConfigurableCaseResponseInfo() As ConfigurableCaseResponseInfo
        Get
            Return _ConfigurableCaseResponseInfo
        End Get
        Set(ByVal Value As ConfigurableCaseResponseInfo)
            _ConfigurableCaseResponseInfo = Value
        End Set
    End Property
    Property ConfigurableCaseRequestInfo() As ConfigurableCaseRequestInfo
        Get
            Return _ConfigurableCaseRequestInfo
        End Get
        Set(ByVal Value As ConfigurableCaseRequestInfo)
            _ConfigurableCaseRequestInfo = Value
        End Set
    End Property
    Public Property nvAutoNumFormat() As String
        Get
            Return _nvAutoNumFormat
        End Get
        Set(ByVal Value As String)
            _nvAutoNumFormat = Value
        End Set
    End Property
    Public Property nvAutoNumPrefix() As String
        Get
            Return _nvAutoNumPrefix
        End Get
        Set(ByVal Value As String)
            _nvAutoNumPrefix = Value
        End Set
    End Property
    Public Property intCaseTypeID() As Integer
        Get
            Return _intCaseTypeID
        End Get
        Set(ByVal Value As Integer)
            _intCaseTypeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds twenty parameters from the request info, runs GTKT_SP_ConfigurableCase and maps the
    ''' outcome into the response info. On success ErrorCode is "000" and ErrorMessage carries the
    ''' procedure's scalar result. SQL errors are translated in the Catch below; any other exception
    ''' is not caught and reaches the caller.
    ''' </summary>
    Public Sub ConfigurableCase()
        'Load Parameters to pass to SP
        Dim oParam(19) As SqlParameter
        oParam(0) = New SqlParameter("@intAttendantID", SqlDbType.Int)
        oParam(0).Value = _ConfigurableCaseRequestInfo.intAttendantId
        oParam(1) = New SqlParameter("@int_TicketID", SqlDbType.BigInt)
        oParam(1).Value = _ConfigurableCaseRequestInfo.intTicketID
        oParam(2) = New SqlParameter("@intUserAssignedTo", SqlDbType.Int)
        ' IIf returns Object, so DBNull and the integer can share one expression. Both branches
        ' are evaluated, which does no harm here because neither has side effects. A value of 0
        ' means no assigned user and is sent as NULL.
        oParam(2).Value = IIf(_ConfigurableCaseRequestInfo.intUserAssignedTo = 0, DBNull.Value, _ConfigurableCaseRequestInfo.intUserAssignedTo)
        oParam(3) = New SqlParameter("@intStageId", SqlDbType.Int)
        oParam(3).Value = _ConfigurableCaseRequestInfo.intStageID
        oParam(4) = New SqlParameter("@dtEventDateTime", SqlDbType.DateTime)
        oParam(4).Value = _ConfigurableCaseRequestInfo.dtEventDateTime
        oParam(5) = New SqlParameter("@strNotes", SqlDbType.NText)
        oParam(5).Value = _ConfigurableCaseRequestInfo.strNotes
        oParam(6) = New SqlParameter("@intReasonId", SqlDbType.Int)
        ' As with the assigned user, a reason ID of 0 is sent as NULL rather than as the number 0.
        oParam(6).Value = IIf(_ConfigurableCaseRequestInfo.intReasonID = 0, Convert.DBNull, _ConfigurableCaseRequestInfo.intReasonID)
        oParam(7) = New SqlParameter("@nvStatus", SqlDbType.NVarChar, 20)
        oParam(7).Value = _ConfigurableCaseRequestInfo.nvStatus
        oParam(8) = New SqlParameter("@nvDesc", SqlDbType.NVarChar, 1000)
        oParam(8).Value = _ConfigurableCaseRequestInfo.nvDesc
        oParam(9) = New SqlParameter("@intEventTypeID", SqlDbType.Int)
        oParam(9).Value = _ConfigurableCaseRequestInfo.intEventTypeID
        oParam(10) = New SqlParameter("@intEventDescID", SqlDbType.Int)
        oParam(10).Value = _ConfigurableCaseRequestInfo.intEventDescID

        oParam(11) = New SqlParameter("@intNextStageID", SqlDbType.Int)
        oParam(11).Value = _ConfigurableCaseRequestInfo.intNextStageID
        oParam(12) = New SqlParameter("@bitSaveStageID", SqlDbType.Bit)
        oParam(12).Value = _ConfigurableCaseRequestInfo.bitSaveStageID

        oParam(13) = New SqlParameter("@intOperationID", SqlDbType.Int)
        oParam(13).Value = _ConfigurableCaseRequestInfo.intOperationId
        oParam(14) = New SqlParameter("@bitPayment", SqlDbType.Bit)
        oParam(14).Value = _ConfigurableCaseRequestInfo.bitPayment

        oParam(15) = New SqlParameter("@nv_LocaleID", SqlDbType.NVarChar, 10)
        oParam(15).Value = _ConfigurableCaseRequestInfo.nvLocaleID
        'ticket 3265
        oParam(16) = New SqlParameter("@nvCaseNumber", SqlDbType.NVarChar, 50)
        oParam(16).Value = _ConfigurableCaseRequestInfo.nvCaseNumber
        oParam(17) = New SqlParameter("@dtCaseDate", SqlDbType.DateTime)
        ' nvCaseDate is nullable: without a value the parameter is NULL, otherwise it is the date
        ' itself.
        oParam(17).Value = IIf(_ConfigurableCaseRequestInfo.nvCaseDate.HasValue, _ConfigurableCaseRequestInfo.nvCaseDate, DBNull.Value)
        oParam(18) = New SqlParameter("@intCaseTypeID", SqlDbType.Int)
        oParam(18).Value = _ConfigurableCaseRequestInfo.intCaseTypeID

        oParam(19) = New SqlParameter("@intContactID", SqlDbType.Int)
        ' Only positive contact IDs are sent, so 0 or -3 both become NULL while 42 is sent as 42.
        If (_ConfigurableCaseRequestInfo.intContactID > 0) Then
            oParam(19).Value = _ConfigurableCaseRequestInfo.intContactID
        Else
            oParam(19).Value = DBNull.Value
        End If
        Try

            Dim strCaseNumber As String
            ' The scalar result is converted implicitly to String and handed back through
            ' ErrorMessage, not through ErrorCode.
            strCaseNumber = SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_ConfigurableCase]", oParam)

            Me.ConfigurableCaseResponseInfo.ErrorCode = "000"
            Me.ConfigurableCaseResponseInfo.ErrorMessage = strCaseNumber
        Catch ex As System.Data.SqlClient.SqlException

            Dim strError As String
            ' Only the first SQL error is inspected. Splitting on the pipe means a message such as
            ' "002|some text" yields code "002", with "some text" as the message.
            Dim strs() As String = ex.Errors(0).Message.Split("|")

            ' Messages that do not start with "002" are compared whole. So "001" and "100" must be
            ' the entire error text to reach their cases; "001|x" falls through to Case Else.
            If (strs(0) = "002") Then
                strError = "002"
            Else
                strError = ex.Errors(0).Message
            End If
            Select Case strError
                Case "001"
                    _ConfigurableCaseResponseInfo.ErrorCode = "001"
                    _ConfigurableCaseResponseInfo.ErrorMessage = "ActionNotPermitted"
                Case "100"
                    _ConfigurableCaseResponseInfo.ErrorCode = "100"
                    _ConfigurableCaseResponseInfo.ErrorMessage = "WSPCNMovedToAnotherStage"
                Case "002"
                    _ConfigurableCaseResponseInfo.ErrorCode = "002"
                    _ConfigurableCaseResponseInfo.ErrorMessage = strs(1)
                    'strs(1) means the string after the pipe symbol and that means this will return only error message 
                Case Else
                    ' Any other SQL error is passed through as the exception number, converted to
                    ' a string, together with the full message.
                    _ConfigurableCaseResponseInfo.ErrorCode = ex.Number
                    _ConfigurableCaseResponseInfo.ErrorMessage = ex.Message
            End Select

        Finally
            oParam = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the request's ticket in GTKT_SP_ValidateEventDetails and runs ConfigurableCase only
    ''' when that lookup returns no rows. A row sets "003" and "ValidateAppeal" instead. The lookup
    ''' and the case creation run under the same shared lock, so two concurrent callers in this
    ''' process cannot both pass the check before either one creates the case.
    ''' </summary>
    Public Sub validateEventDetailsByObjectId(Optional ByVal intSourceTypeID As String = "0")
        SyncLock (_AppealAddLock)
            Dim oParam(2) As SqlParameter
            oParam(0) = New SqlParameter("@intObjectId", SqlDbType.Int)
            oParam(0).Value = _ConfigurableCaseRequestInfo.intTicketID
            oParam(1) = New SqlParameter("@intSourceTypeID", SqlDbType.Int)
            ' intSourceTypeID arrives as a string, "0" by default, and is assigned to an Int
            ' parameter, so it has to be numeric text.
            oParam(1).Value = intSourceTypeID
            oParam(2) = New SqlParameter("@nvOperation", SqlDbType.NVarChar)
            oParam(2).Value = "getEventDetailsByEventDescID"

            Dim dt As DataTable = Nothing
            dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_ValidateEventDetails]", oParam).Tables(0)
            oParam = Nothing

            ' Only the row count of the first result table matters; none of its columns are read.
            If dt.Rows.Count > 0 Then
                'senario case exists
                _ConfigurableCaseResponseInfo.ErrorCode = "003"
                _ConfigurableCaseResponseInfo.ErrorMessage = "ValidateAppeal"
                Exit Sub
            End If

            ' Still inside the lock. ConfigurableCase writes the response itself, including for
            ' the SQL errors it catches.
            ConfigurableCase()

        End SyncLock
    End Sub
    ''' <summary>
    ''' Asks GTKT_sp_OnlineAppeal, with operation validateTicketForAppeal, about one ticket and
    ''' always returns an Appeal; only the first row is read. No row gives code "111", and any
    ''' exception, such as a missing column or a failed connection, gives "002" and "INTERNAL
    ''' ERROR". Callers therefore never see an exception from this method.
    ''' </summary>
    Public Function validateEventDetails(ByVal intTicketID As Integer) As Appeal

        Dim oParam(1) As SqlParameter
        oParam(0) = New SqlParameter("@intObjectId", SqlDbType.Int)
        oParam(0).Value = intTicketID
        oParam(1) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(1).Value = "validateTicketForAppeal"
        Dim objAppeal As New Appeal
        Try
            Using oDR As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, "GTKT_sp_OnlineAppeal", oParam)
                If oDR.HasRows = True Then
                    oDR.Read()
                    objAppeal.ResponseCode = oDR("ResponseCode")
                    objAppeal.ResponseLevel = oDR("ResponseLevel")
                    objAppeal.ResponseMessage = oDR("ResponseMessage")
                Else
                    objAppeal.ResponseCode = "111"
                    objAppeal.ResponseLevel = "ERROR"
                    objAppeal.ResponseMessage = "NO MATCHING TICKET FOUND IN SYSTEM"
                End If
            End Using
        Catch ex As Exception
            With objAppeal
                .ResponseCode = "002"
                .ResponseLevel = "ERROR"
                .ResponseMessage = "INTERNAL ERROR"
            End With
        Finally
            oParam = Nothing
        End Try

        Return objAppeal
    End Function
    ''' <summary>
    ''' Runs the same lookup, under the same lock, as validateEventDetailsByObjectId but only
    ''' reports the result and creates no case. A row gives "223" and "APPEAL CREATION NOT ALLOWED";
    ''' no row gives "000" and "APPEAL SUCCESS".
    ''' </summary>
    Public Sub validateEvent(Optional ByVal intSourceTypeID As String = "0")
        SyncLock (_AppealAddLock)
            Dim oParam(2) As SqlParameter
            oParam(0) = New SqlParameter("@intObjectId", SqlDbType.Int)
            oParam(0).Value = _ConfigurableCaseRequestInfo.intTicketID
            oParam(1) = New SqlParameter("@intSourceTypeID", SqlDbType.Int)
            oParam(1).Value = intSourceTypeID
            oParam(2) = New SqlParameter("@nvOperation", SqlDbType.NVarChar)
            oParam(2).Value = "getEventDetailsByEventDescID"

            Dim dt As DataTable = Nothing
            dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_ValidateEventDetails]", oParam).Tables(0)
            oParam = Nothing

            If dt.Rows.Count > 0 Then
                'senario case exists
                _ConfigurableCaseResponseInfo.ErrorCode = "223"
                _ConfigurableCaseResponseInfo.ErrorMessage = "APPEAL CREATION NOT ALLOWED"
                Exit Sub
            End If

            ' Reached only on the no-row path; the Exit Sub above keeps the "223" result.
            _ConfigurableCaseResponseInfo.ErrorCode = "000"
            _ConfigurableCaseResponseInfo.ErrorMessage = "APPEAL SUCCESS"


        End SyncLock
    End Sub
    ''' <summary>
    ''' Looks up a case type by name within an organization. On a hit it copies the first row into
    ''' intCaseTypeID, nvAutoNumPrefix and nvAutoNumFormat and returns True; otherwise it returns
    ''' False and leaves those properties unchanged. A NULL prefix or format column becomes an empty
    ''' string, because ToString on DBNull gives String.Empty.
    ''' </summary>
    Public Function getCaseTypeIDByName(ByVal nvCaseTypeName As String, ByVal intOrganizationID As Integer) As Boolean
        Dim oParam(2) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getCaseTypeIDByName"
        oParam(1) = New SqlParameter("@nvCaseTypeName", SqlDbType.NVarChar, 50)
        oParam(1).Value = nvCaseTypeName
        oParam(2) = New SqlParameter("@intOrganizationID", SqlDbType.Int)
        oParam(2).Value = intOrganizationID
        Dim blnReturn As Boolean = False

        Using dr As SqlDataReader = SqlHelper.ExecuteReader(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_CaseType]", oParam)
            If dr.Read() Then
                intCaseTypeID = dr.Item("int_CaseTypeID")
                nvAutoNumPrefix = dr.Item("nv_NumPrefix").ToString()
                nvAutoNumFormat = dr.Item("nv_NumFormat").ToString()
                blnReturn = True
            Else
                blnReturn = False
            End If
        End Using
        oParam = Nothing

        getCaseTypeIDByName = blnReturn
    End Function
    ''' <summary>
    ''' Returns Last Case Number by Case Type ID
    ''' </summary>

    Public Function getLastCaseNumberByCaseTypeId(ByVal intCaseTypeID As Integer) As String
        ' The intCaseTypeID argument is sent, not the property of the same name. After
        ' getCaseTypeIDByName, a caller must therefore pass that property in explicitly. The
        ' procedure's scalar result is returned as a string.
        Dim oParam(3) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getLastCaseNumberByCaseTypeId"
        oParam(1) = New SqlParameter("@intCaseTypeID", SqlDbType.Int)
        oParam(1).Value = intCaseTypeID
        Dim strCaseNumber As String
        strCaseNumber = SqlHelper.ExecuteScalar(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_CaseType]", oParam)
        getLastCaseNumberByCaseTypeId = strCaseNumber

    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me.disposedValue = True

    End Sub
#End Region

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
#End Region

#Region "Class Reason"
Public Class BO_Reason
    Implements IDisposable

    Private _intOrganisationID As Integer
    Public Property intOrganisationID() As Integer
        Get
            Return _intOrganisationID
        End Get
        Set(ByVal Value As Integer)
            _intOrganisationID = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the intOrganisationID property, so that property must be set before the call; left
    ''' unset, it sends 0.
    ''' </summary>
    Public Function getReasonsByOrganisationId() As DataTable
        Dim oParam(1) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getReasonsByOrganisationID"
        oParam(1) = New SqlParameter("@intOrganisationId", SqlDbType.Int)
        oParam(1).Value = _intOrganisationID
        Dim dt As DataTable = Nothing
        dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Reason]", oParam).Tables(0)
        oParam = Nothing
        getReasonsByOrganisationId = dt
    End Function
    ''' <summary>
    ''' Filters reasons by action name for one ticket. The Integer ticket ID is sent as BigInt,
    ''' which widens it without loss.
    ''' </summary>
    Public Function getReasonsByTicketIdByAction(ByVal strAction As String, ByVal intTicketID As Integer) As DataTable
        Dim oParam(2) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getReasonByActionName"
        oParam(1) = New SqlParameter("@intTicketID", SqlDbType.BigInt)
        oParam(1).Value = intTicketID
        oParam(2) = New SqlParameter("@nvActionName", SqlDbType.NVarChar, 200)
        oParam(2).Value = strAction
        Dim dt As DataTable = Nothing
        dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Reason]", oParam).Tables(0)
        oParam = Nothing
        getReasonsByTicketIdByAction = dt
    End Function

    ''' <summary>
    ''' Same shape as the ticket variant, but keyed by permit ID and using its own operation name.
    ''' </summary>
    Public Function getReasonsByPermitIdByAction(ByVal strAction As String, ByVal intPermitID As Integer) As DataTable
        Dim oParam(2) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getReasonByActionNamewithPermitID"
        oParam(1) = New SqlParameter("@intPermitID", SqlDbType.BigInt)
        oParam(1).Value = intPermitID
        oParam(2) = New SqlParameter("@nvActionName", SqlDbType.NVarChar, 200)
        oParam(2).Value = strAction
        Dim dt As DataTable = Nothing
        dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Reason]", oParam).Tables(0)
        oParam = Nothing
        getReasonsByPermitIdByAction = dt
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me.disposedValue = True

    End Sub
#End Region
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
#End Region


#Region "Class Location"
''' <summary>
''' Queries GTKT_SP_Locations. As in BO_Reason, the inputs are properties that must be set before
''' the call, and each query returns the first result table.
''' </summary>
Public Class BO_Location
    Implements IDisposable
    Private _intOrganizationId As Integer

    Public Property intOrganizationId() As Integer
        Get
            Return _intOrganizationId
        End Get
        Set(ByVal Value As Integer)
            _intOrganizationId = Value
        End Set
    End Property
    Private _intEZoneId As Integer

    Public Property intEZoneId() As Integer
        Get
            Return _intEZoneId
        End Get
        Set(ByVal Value As Integer)
            _intEZoneId = Value
        End Set
    End Property
    Private _intLocationId As Integer

    Public Property intLocationId() As Integer
        Get
            Return _intLocationId
        End Get
        Set(ByVal Value As Integer)
            _intLocationId = Value
        End Set
    End Property
    Private _intAttendantId As Integer
    ''' <summary>
    ''' Property declaration for Business Object AttendantID
    ''' </summary>
    Public Property intAttendantId() As Integer
        Get
            Return _intAttendantId
        End Get
        Set(ByVal Value As Integer)
            _intAttendantId = Value
        End Set
    End Property
    ''' <summary>
    ''' Sends only the organization ID, with operation GETALL. Neither query sends intEZoneId or
    ''' intLocationId.
    ''' </summary>
    Public Function getLocationList() As DataTable
        Dim oParam(1) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "GETALL"
        oParam(1) = New SqlParameter("@intOrganizationId", SqlDbType.Int)
        oParam(1).Value = _intOrganizationId
        Dim dt As DataTable = Nothing
        dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Locations]", oParam).Tables(0)
        oParam = Nothing
        getLocationList = dt
    End Function

    ''' <summary>
    ''' Retrieve Assigned Locations based on AttendantID
    ''' </summary>
    ''' <returns>DataTable of Assigned Location based on AttendantID</returns>
    Public Function getLocationbyAttendantID() As DataTable
        ' Uses intAttendantId, so it must be set first; left unset, it sends 0.
        Dim oParam(1) As SqlParameter
        oParam(0) = New SqlParameter("@nvOperation", SqlDbType.NVarChar, 50)
        oParam(0).Value = "getLocationbyAttendantID"
        oParam(1) = New SqlParameter("@intAttendantId", SqlDbType.Int)
        oParam(1).Value = _intAttendantId
        Dim dt As DataTable = Nothing
        dt = SqlHelper.ExecuteDataset(strConnStr, CommandType.StoredProcedure, "[dbo].[GTKT_SP_Locations]", oParam).Tables(0)
        oParam = Nothing
        getLocationbyAttendantID = dt
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Me.disposedValue = True

    End Sub
#End Region
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
#End Region

End Namespace
