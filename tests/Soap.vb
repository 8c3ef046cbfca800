' The tests share one database and log files, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Calls the web services at http://127.0.0.1:8080 with SOAP 1.1 as a caller does, and reads what the
''' calls left in the database (tests/data.sql) and in the log and mail folders.
''' </summary>
Public Module Soap
    Public Const Tempuri As String = "http://tempuri.org/"
    Private ReadOnly Client As New HttpClient() With {.Timeout = TimeSpan.FromMinutes(2)}

    ''' <summary>The repository root, where the site's log files and mail folder are.</summary>
    Public ReadOnly Property Root As String
        Get
            Dim folder = New DirectoryInfo(AppContext.BaseDirectory)
            While Not File.Exists(Path.Combine(folder.FullName, "start.sh"))
                folder = folder.Parent
            End While
            Return folder.FullName
        End Get
    End Property

    ''' <summary>The response element of service.method, called with body inside the method's element.</summary>
    Public Function CallMethod(service As String, method As String, ns As String, body As String, Optional header As String = "") As XElement
        Dim response = Post(service, method, ns, body, header)
        Dim text = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, text)
        Return XDocument.Parse(text).Descendants().First(Function(e) e.Name.LocalName = method & "Response").Elements().First()
    End Function

    ''' <summary>The HTTP answer to service.method, called with header inside soap:Header.</summary>
    Public Function Post(service As String, method As String, ns As String, body As String, Optional header As String = "") As HttpResponseMessage
        Dim envelope = $"<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
                       $"<soap:Header>{header}</soap:Header><soap:Body><{method} xmlns=""{ns}"">{body}</{method}></soap:Body></soap:Envelope>"
        Using content As New StringContent(envelope, Encoding.UTF8, "text/xml")
            content.Headers.Add("SOAPAction", $"""{ns}{method}""")
            Return Client.PostAsync($"http://127.0.0.1:8080/{service}.asmx", content).Result
        End Using
    End Function

    Public Function Describe(service As String) As String
        Return Client.GetStringAsync($"http://127.0.0.1:8080/{service}.asmx?WSDL").Result
    End Function

    ''' <summary>The text of every descendant with that name.</summary>
    Public Function Fields(element As XElement, name As String) As String()
        Return element.Descendants().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).ToArray()
    End Function

    ''' <summary>The text of the first descendant with that name; Nothing when there is none.</summary>
    Public Function Field(element As XElement, name As String) As String
        Return Fields(element, name).FirstOrDefault()
    End Function

    ''' <summary>The first value of a query on the tests' database, with @p0, @p1... as its values.</summary>
    Public Function Query(Of T)(sql As String, ParamArray values() As Object) As T
        Using connection As New MySqlConnection("Server=127.0.0.1;Port=3307;User ID=root;Database=torriza")
            connection.Open()
            Using command As New MySqlCommand(sql, connection)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return CType(Convert.ChangeType(command.ExecuteScalar(), GetType(T)), T)
            End Using
        End Using
    End Function
End Module
