Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

''' <summary>
''' Drives the site that start.sh serves as a browser does: one cookie jar, and the page's hidden
''' fields (view state, event validation) carried into each postback. Reads MariaDB directly.
''' </summary>
Public Class Site
    Public Const Root As String = "http://127.0.0.1:8080/"
    Public Const AddForm As String = "Promotions/Promotion_Level_Edit.aspx?PriceGroupID=1&NPromotionBaseOn=1"
    Public Const ListURL As String = "/Promotions/Promotion_Level.aspx?PriceGroupID=1&NPromotionBaseOn=1"
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(Root)}
    Public Html As String
    Public Location As String

    ''' <summary>A site signed in as the seeded staff.</summary>
    Public Shared Function SignedIn() As Site
        Dim Browser As New Site
        Browser.Open("Login.aspx")
        Browser.Post("Login.aspx", "btLogin", "txtStaffCode=admin", "txtPassword=admin")
        Return Browser
    End Function

    Public Function Open(ByVal URL As String) As HttpStatusCode
        Return Answer(Client.GetAsync(URL).Result)
    End Function

    ''' <summary>Posts the last page's hidden fields with the button and the fields given as name=value.</summary>
    Public Function Post(ByVal URL As String, ByVal Button As String, ByVal ParamArray Fields() As String) As HttpStatusCode
        Dim Form As New List(Of KeyValuePair(Of String, String))
        For Each Hidden As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            Form.Add(New KeyValuePair(Of String, String)(Hidden.Groups(1).Value, WebUtility.HtmlDecode(Hidden.Groups(2).Value)))
        Next
        For Each Field As String In Fields.Append(Button & "=x")
            Form.Add(New KeyValuePair(Of String, String)(Field.Split("="c, 2)(0), Field.Split("="c, 2)(1)))
        Next
        Return Answer(Client.PostAsync(URL, New FormUrlEncodedContent(Form)).Result)
    End Function

    Private Function Answer(ByVal Response As HttpResponseMessage) As HttpStatusCode
        Html = Response.Content.ReadAsStringAsync().Result
        Location = If(Response.Headers.Location Is Nothing, "", Response.Headers.Location.OriginalString)
        Return Response.StatusCode
    End Function

    ''' <summary>The inner HTML of the span with that id, Nothing when the page has none.</summary>
    Public Function Span(ByVal ID As String) As String
        Dim Found As Match = Regex.Match(Html, "<span id=""" & ID & """[^>]*>(.*?)</span>", RegexOptions.Singleline)
        Return If(Found.Success, Found.Groups(1).Value, Nothing)
    End Function

    ''' <summary>The input tag with that id, "" when the page has none.</summary>
    Public Function Input(ByVal ID As String) As String
        Return Regex.Match(Html, "<input[^>]*id=""" & ID & """[^>]*>").Value
    End Function

    Public Function Value(ByVal ID As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Input(ID), "value=""([^""]*)""").Groups(1).Value)
    End Function

    Public Shared Function Query(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Using Connection As New MySqlConnection("Server=127.0.0.1;Database=promotion;Uid=promotion;Pwd=promotion;SslMode=None")
            Dim Command As New MySqlCommand(SQL, Connection)
            For i As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Dim Table As New DataTable
            Connection.Open()
            Table.Load(Command.ExecuteReader())
            Return Table
        End Using
    End Function

    ''' <summary>The saved level of that name: its Promotionlevels row joined to its sub price group.</summary>
    Public Shared Function Saved(ByVal Name As String) As DataTable
        Return Query("SELECT g.*, l.PromotionLevelID, l.PriceGroupID AS PromotionID, l.PromotionLevelStart, l.PromotionLevelEnd, l.AppliedOnlyInCurrentLevel, l.UpdateStaffID AS LevelStaffID " & _
                     "FROM Promotionlevels l JOIN PromotionPriceGroup g ON g.PriceGroupID=l.SubPriceGroupID WHERE g.PromotionPriceName=@p0", Name)
    End Function
End Class
