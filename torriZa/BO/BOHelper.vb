Namespace BO
''' <summary>
''' Parameters and responses shared by the business objects.
''' </summary>
Friend Module BOHelper

    Friend Const NoMatchingTicket As String = "NO MATCHING TICKET FOUND IN SYSTEM"

    ''' <summary>
    ''' A stored-procedure parameter typed from its value; Nothing goes as NULL.
    ''' </summary>
    Friend Function NewParameter(ByVal name As String, ByVal value As Object) As SqlParameter
        Return New SqlParameter(name, If(value, DBNull.Value))
    End Function

    ''' <summary>
    ''' One parameter for each public property of the request, named after the property.
    ''' </summary>
    Friend Function RequestParameters(ByVal objRequest As Object) As SqlParameter()
        Return objRequest.GetType().GetProperties().Select(Function(p) NewParameter("@" & p.Name, p.GetValue(objRequest, Nothing))).ToArray()
    End Function

    ''' <summary>
    ''' Sets ResponseCode, ResponseLevel ("SUCCESS" for "000", else "ERROR") and ResponseMessage.
    ''' </summary>
    Friend Sub SetResponse(ByVal objResponse As Object, ByVal strCode As String, ByVal strMessage As String)
        objResponse.ResponseCode = strCode
        objResponse.ResponseLevel = If(strCode = "000", "SUCCESS", "ERROR")
        objResponse.ResponseMessage = strMessage
    End Sub

End Module
End Namespace
