Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Npgsql

' The tests share the hospital's settings row, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A browser session on the site that start.sh runs, and its database.</summary>
Public Class Site
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    Public Function Open(ByVal sPath As String, Optional ByVal oPost As HttpContent = Nothing) As (Url As String, Html As String)
        Dim oResponse As HttpResponseMessage = If(oPost Is Nothing, Client.GetAsync(sPath), Client.PostAsync(sPath, oPost)).Result
        Return (oResponse.RequestMessage.RequestUri.ToString(), oResponse.Content.ReadAsStringAsync().Result)
    End Function

    Public Function SignIn(ByVal sUserCode As String, ByVal sDoCode As String) As (Url As String, Html As String)
        Dim oFields As New Dictionary(Of String, String) From {{"txtUserCode", sUserCode}, {"txtDoCode", sDoCode}, {"btnSignIn", "Sign in"}}
        For Each oMatch As Match In Regex.Matches(Open("Login.aspx").Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            oFields(oMatch.Groups(1).Value) = oMatch.Groups(2).Value
        Next
        Return Open("Login.aspx", New FormUrlEncodedContent(oFields))
    End Function

    ''' <summary>Posts JSON as the page's scripts do; the answer "d" as text.</summary>
    Public Function PageMethod(ByVal sMethod As String, ByVal oArgs As Object) As String
        Dim sJson As String = Open("EMR/DoctorHome.aspx/" & sMethod, New StringContent(JsonSerializer.Serialize(oArgs), Encoding.UTF8, "application/json")).Html
        Return JsonDocument.Parse(sJson).RootElement.GetProperty("d").ToString()
    End Function

    ''' <summary>A page method that takes paramData: name, value, name, value, ...</summary>
    Public Function ParamData(ByVal sMethod As String, ParamArray sPairs() As String) As String
        Return PageMethod(sMethod, New With {.paramData = Enumerable.Range(0, sPairs.Length \ 2).ToDictionary(Function(i) sPairs(2 * i), Function(i) sPairs(2 * i + 1))})
    End Function

    Public Shared Function NewCode(ByVal sPrefix As String) As String
        Return sPrefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>The first column of the first row, as text.</summary>
    Public Shared Function Sql(ByVal sSql As String, ParamArray oArgs() As Object) As String
        Using oCon As New NpgsqlConnection("Host=127.0.0.1;Port=5433;Database=emr;Username=postgres")
            oCon.Open()
            Using oCmd As New NpgsqlCommand(sSql, oCon)
                For Each oArg As Object In oArgs
                    oCmd.Parameters.Add(New NpgsqlParameter With {.Value = oArg})
                Next
                Return Convert.ToString(oCmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>A new doctor; sSettings, such as "CASUALTY_YN = 'Y'", sets more of its row.</summary>
    Public Shared Function NewDoctor(Optional ByVal sSettings As String = "DO_NAME = 'Test'") As String
        Dim sDoCode As String = NewCode("D")
        Sql("INSERT INTO DOCTOR_MASTER (DO_CODE) VALUES ($1)", sDoCode)
        Sql("UPDATE DOCTOR_MASTER SET " & sSettings & " WHERE DO_CODE = $1", sDoCode)
        Return sDoCode
    End Function
End Class
