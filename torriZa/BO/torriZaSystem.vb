Namespace BO
Public Class torriZaSystem

    ''' <summary>
    ''' The web.config connection string of that name; Nothing when there is none.
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal appName As String) As String
        Dim oSettings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(appName)
        If oSettings Is Nothing Then Return Nothing
        Return oSettings.ConnectionString
    End Function

End Class
End Namespace
