Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml.Linq
Imports Npgsql
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running site (SITE_DIR, on 127.0.0.1:8080) and its database. Every row a test adds has a
''' patient, doctor or blood group code that starts with this run's prefix, and is deleted when
''' the run ends.
''' </summary>
Public Module Site
    Public ReadOnly SiteDir As String = Environment.GetEnvironmentVariable("SITE_DIR")
    Public ReadOnly Run As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly Serializer As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
    Private ReadOnly ConnectionString As String = (From e In XDocument.Load(Path.Combine(SiteDir, "Web.config")).Descendants("add")
                                                   Where CStr(e.Attribute("name")) = "EMR" Select CStr(e.Attribute("connectionString"))).First()
    Private counter As Integer

    ''' <summary>A new code of this run.</summary>
    Public Function NewCode() As String
        counter += 1
        Return Run & "-" & counter
    End Function

    Public Function Day(ByVal daysAgo As Integer) As Date
        Return Date.Today.AddDays(-daysAgo)
    End Function

    Public Function Text(ByVal value As Date) As String
        Return value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Runs SQL whose values are bound to @p0, @p1, ...; returns the first column of the first row.</summary>
    Public Function Sql(ByVal query As String, ByVal ParamArray values() As Object) As Object
        Using connection As New NpgsqlConnection(ConnectionString), command As New NpgsqlCommand(query, connection)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Adds a row from column, value pairs; returns its first column (the key).</summary>
    Public Function Insert(ByVal table As String, ByVal ParamArray columnValues() As Object) As Object
        Dim columns As New List(Of String), values As New List(Of Object)
        For i As Integer = 0 To columnValues.Length - 1 Step 2
            columns.Add(CStr(columnValues(i)))
            values.Add(columnValues(i + 1))
        Next
        Dim names = Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)
        Return Sql("INSERT INTO " & table & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", names) & ") RETURNING *", values.ToArray())
    End Function

    Public Function AddDoctor(ByVal salutation As String, ByVal name As String) As String
        Return CStr(Insert("doctors", "do_code", NewCode(), "salutalias", salutation, "doc_name", name))
    End Function

    ''' <summary>Adds a visit of the patient with the doctor, on that date, with the notes given as column, value pairs.</summary>
    Public Function AddVisit(ByVal ptNo As String, ByVal doCode As String, ByVal ipNo As Integer, ByVal visitDate As Date, ByVal ParamArray notes() As Object) As Integer
        Return CInt(Insert("antenatal_notes", New Object() {"pt_no", ptNo, "do_code", doCode, "ip_no", ipNo, "ant_date", visitDate}.Concat(notes).ToArray()))
    End Function

    Public Sub DeleteRunData()
        Dim pattern As String = Run & "-%"
        Sql("DELETE FROM antenatal_notes WHERE pt_no LIKE @p0 OR do_code LIKE @p0; DELETE FROM op_consultations WHERE pt_no LIKE @p0; " &
            "DELETE FROM doctor_settings WHERE do_code LIKE @p0; DELETE FROM doctors WHERE do_code LIKE @p0; " &
            "DELETE FROM blood_groups WHERE bgc_code LIKE @p0", pattern)
    End Sub

    ''' <summary>Opens the page with that query, signed in through the sign-in address or not.</summary>
    Public Function OpenPage(ByVal query As String, Optional ByVal signedIn As Boolean = True) As HttpResponseMessage
        Dim client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}) With {
            .BaseAddress = New Uri("http://127.0.0.1:8080/")}
        If signedIn Then client.PostAsync("Login.aspx", New FormUrlEncodedContent({New KeyValuePair(Of String, String)("UserName", "nurse")})).Result.Dispose()
        Return client.GetAsync("EMR/AntenatalSummary.aspx?" & query).Result
    End Function

    Public Function Html(ByVal response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Calls the page method DateWiseSearch as the page's script does; Nothing for a null answer.</summary>
    Public Function DateWiseSearch(ByVal ptNo As String, ByVal doCode As String, ByVal fromDate As String, ByVal toDate As String,
                                   ByVal type As String, ByVal showAntenatalCard As String) As String
        Dim body As String = Serializer.Serialize(New Dictionary(Of String, String) From {
            {"PatientNo", ptNo}, {"DoCode", doCode}, {"Fromdate", fromDate}, {"Todate", toDate}, {"Type", type}, {"ShowAntenatalCard", showAntenatalCard}})
        Using client As New HttpClient()
            Dim response = client.PostAsync("http://127.0.0.1:8080/EMR/AntenatalSummary.aspx/DateWiseSearch",
                                            New StringContent(body, Encoding.UTF8, "application/json")).Result
            response.EnsureSuccessStatusCode()
            Return CStr(Serializer.Deserialize(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)("d"))
        End Using
    End Function
End Module

''' <summary>Deletes this run's rows once all tests have run.</summary>
Public Class RunData
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteRunData()
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of RunData)
End Class
