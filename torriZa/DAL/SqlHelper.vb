Namespace DAL
''' <summary>
''' Runs the business objects' stored procedures. strConnStr is the connection string of the current
''' request, which Application_BeginRequest stores in HttpContext.Current.Items("_db_"). Nothing entries
''' in a parameter array are skipped.
''' </summary>
Public Module SqlHelper

    Public ReadOnly Property strConnStr() As String
        Get
            ' This is read on every access from the current request's items. Outside a request
            ' HttpContext.Current is Nothing and this throws, and if "_db_" was never stored, CStr
            ' gives Nothing.
            Return CStr(HttpContext.Current.Items("_db_"))
        End Get
    End Property

    Private Function CreateCommand(ByVal oConnection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlCommand
        Dim oCommand As New SqlCommand(commandText, oConnection)
        oCommand.CommandType = commandType
        ' commandParameters itself must not be Nothing, or For Each throws, while an empty array
        ' adds nothing. An SqlParameter can belong to only one command's collection at a time, so
        ' reusing the same parameter objects in another live command throws.
        For Each oParam As SqlParameter In commandParameters
            If oParam IsNot Nothing Then oCommand.Parameters.Add(oParam)
        Next
        Return oCommand
    End Function

    Public Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As Object
        Using oConnection As New SqlConnection(connectionString)
            oConnection.Open()
            ' The Using block disposes of the connection even though Return is inside it. The
            ' result is the first column of the first row, or Nothing when there are no rows.
            Return CreateCommand(oConnection, commandType, commandText, commandParameters).ExecuteScalar()
        End Using
    End Function

    Public Function ExecuteDataset(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As DataSet
        Dim ds As New DataSet()
        Using oConnection As New SqlConnection(connectionString)
            ' The connection is not opened here because Fill opens and closes it itself. Each
            ' result set becomes one table, named Table, Table1 and so on.
            Using da As New SqlDataAdapter(CreateCommand(oConnection, commandType, commandText, commandParameters))
                da.Fill(ds)
            End Using
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' The reader owns its connection: closing the reader closes it.
    ''' </summary>
    Public Function ExecuteReader(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlDataReader
        Dim oConnection As New SqlConnection(connectionString)
        Try
            oConnection.Open()
            Return CreateCommand(oConnection, commandType, commandText, commandParameters).ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            oConnection.Close()
            Throw
        End Try
    End Function

    Public Function ExecuteReader(ByVal connectionString As String, ByVal spName As String, ByVal commandParameters() As SqlParameter) As SqlDataReader
        ' This is shorthand for stored procedures. The caller must close or dispose of the
        ' returned reader, or its connection stays open.
        Return ExecuteReader(connectionString, CommandType.StoredProcedure, spName, commandParameters)
    End Function

End Module
End Namespace
