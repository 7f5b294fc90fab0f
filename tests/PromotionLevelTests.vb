Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' What the promotion level pages do, run against the site that start.sh serves.
''' </summary>
Public Class PromotionLevelTests
    ''' <summary>
    ''' Edit URL of the seeded level: sub price group 2, linked as level 1 to promotion 1. These are
    ''' the same ids the list page links to.
    ''' </summary>
    Private Const EditLevel1 As String = Site.AddForm & "&SubPriceGroupID=2&PromotionLevelID=1"
    ''' <summary>
    ''' Element ids in the order Texts reads them. The expected-text arrays in the tests match them
    ''' position by position, so a new id needs its text in each of those arrays.
    ''' </summary>
    Private Shared ReadOnly TextIDs As String() = {"lb99", "lb0", "lb1", "lb2", "lb3", "lb4", "lb5", "lb6", "lbb0", "lbb1", "lbb3", "RdoType3", "RdoType4",
                                                   "cbDiscountcoupon", "RdoApplied_0", "RdoApplied_1", "RdoActivated_0", "RdoActivated_1", "btCanclePromo"}

    Private Shared Function Unique() As String
        ' Eight hex characters of a new GUID keep names distinct across tests that share the
        ' database, so Saved(Name) finds only this test's rows.
        Return "Level " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A level's fields: its name, the range 10 to 20, applied only in it, not activated, then More.</summary>
    Private Shared Function Level(ByVal Name As String, ByVal ParamArray More() As String) As String()
        ' Fields in More come after the defaults. Post sends every pair, so a repeated field name
        ' is posted twice rather than replacing the default.
        Return {"txtPromotionPriceName=" & Name, "txtStart=10", "txtEnd=20", "RdoApplied=1", "RdoActivated=0"}.Concat(More).ToArray()
    End Function

    ''' <summary>The text of each of TextIDs: a span's, a radio item's or check box's label, or a button's.</summary>
    Private Shared Function Texts(ByVal Browser As Site) As String()
        ' Span returns Nothing when no span has the id, and only then does If fall back to Label.
        ' A span with empty content still wins and gives "".
        Return TextIDs.Select(Function(ID) If(Browser.Span(ID), Label(Browser, ID))).ToArray()
    End Function

    Private Shared Function Label(ByVal Browser As Site, ByVal ID As String) As String
        Dim Found As Match = Regex.Match(Browser.Html, "<label for=""" & ID & """>(.*?)</label>")
        ' With no label for the id, the input's value attribute is used instead; that is how the
        ' Cancel button's text is read.
        Return If(Found.Success, Found.Groups(1).Value, Browser.Value(ID))
    End Function

    Private Shared Function EditURL(ByVal Name As String) As String
        ' Rows(0) throws when no level has that name, so call this only after a successful Add.
        Dim Row As DataRow = Site.Saved(Name).Rows(0)
        Return Site.AddForm & "&SubPriceGroupID=" & Row("PriceGroupID") & "&PromotionLevelID=" & Row("PromotionLevelID")
    End Function

    <Fact>
    Public Sub SignIn_SendsAnonymousToLogin_TellsAWrongPassword_ThenReturnsToThePage()
        Dim Browser As New Site
        ' Site follows no redirects, so an anonymous request shows up as 302 Found, and Location
        ' holds the login URL with its ReturnUrl.
        Assert.Equal(HttpStatusCode.Found, Browser.Open(Site.AddForm))
        Dim LoginURL As String = Browser.Location
        Assert.StartsWith("/Login.aspx?ReturnUrl=", LoginURL)
        ' The GET loads the login form so that Post can carry its hidden view state and validation
        ' fields.
        Browser.Open(LoginURL)
        Browser.Post(LoginURL, "btLogin", "txtStaffCode=admin", "txtPassword=wrong")
        Assert.Equal("Wrong staff code or password.", Browser.Span("ErrMsg"))
        Assert.Equal(HttpStatusCode.Found, Browser.Post(LoginURL, "btLogin", "txtStaffCode=admin", "txtPassword=admin"))
        ' Decoding first keeps the comparison independent of how the redirect escapes the query
        ' string.
        Assert.Equal("/" & Site.AddForm, WebUtility.UrlDecode(Browser.Location))
        ' The cookie set by the successful sign-in now lets the page load.
        Assert.Equal(HttpStatusCode.OK, Browser.Open(Site.AddForm))
    End Sub

    <Fact>
    Public Sub AddForm_ShowsTheTextsTheUnitsOfTheBaseAndTheCoupons()
        Dim Browser As Site = Site.SignedIn()
        Browser.Open(Site.AddForm)
        ' One expected text per TextIDs entry. Yes and No appear twice, once for the Applied radio
        ' list and once for the Activated one.
        Assert.Equal({"Promotion level", "Level name", "Start", "End", "Applied only in this level", "Activated", "Discount", "Coupon on next receipt", "%", "Baht", "Items",
                      "Bonus product", "Coupon only", "Give a coupon", "Yes", "No", "Yes", "No", "Cancel"}, Texts(Browser))
        ' NPromotionBaseOn 1 shows Baht beside Start and End. Below, 2 gives Items and 3 gives
        ' empty spans.
        Assert.Equal({"Baht", "Baht"}, {Browser.Span("lbStart"), Browser.Span("lbEnd")})
        Assert.Equal("Add", Browser.Value("btAddPromo"))
        ' Input returns "" when no input has that id, which shows the Update button is not
        ' rendered on the add form.
        Assert.Equal("", Browser.Input("btUpdatePromo"))
        ' Each option becomes value:text. Value 0 is the placeholder, and the trailing space in
        ' its text is kept.
        Assert.Equal({"0: -- Select -- ", "1:Coupon 10% off", "2:Free drink coupon"},
                     Regex.Matches(Browser.Html, "<option[^>]*value=""(\d+)"">([^<]*)</option>").Select(Function(m) m.Groups(1).Value & ":" & m.Groups(2).Value))
        Browser.Open(Site.AddForm.Replace("NPromotionBaseOn=1", "NPromotionBaseOn=2"))
        Assert.Equal({"Items", "Items"}, {Browser.Span("lbStart"), Browser.Span("lbEnd")})
        Browser.Open(Site.AddForm.Replace("NPromotionBaseOn=1", "NPromotionBaseOn=3"))
        Assert.Equal({"", ""}, {Browser.Span("lbStart"), Browser.Span("lbEnd")})
    End Sub

    <Fact>
    Public Sub AddForm_GivesItsConnectionBackAfterEachRequest()
        Dim Browser As Site = Site.SignedIn()
        ' Counts server sessions of the promotion database user; Site.Query connects as that user
        ' too.
        Dim Connections As String = "SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE USER='promotion'"
        Browser.Open(Site.AddForm)
        Dim Before As Long = Site.Query(Connections).Rows(0)(0)
        ' If each request kept its connection, twenty requests could raise the count by up to 20,
        ' far above the one-connection slack allowed.
        For i As Integer = 1 To 20
            Browser.Open(Site.AddForm)
        Next
        Assert.InRange(CLng(Site.Query(Connections).Rows(0)(0)), 0L, Before + 1)
    End Sub

    <Fact>
    Public Sub Add_SavesTheLevelWithTheSignedInStaffAndReturnsToTheList()
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        Browser.Open(Site.AddForm)
        ' Posts a 15 percent discount, type 1. A 302 redirect to the list shows the save went
        ' through.
        Assert.Equal(HttpStatusCode.Found, Browser.Post(Site.AddForm, "btAddPromo", Level(Name, "DiscountType=RdoType1", "txtPercent=15")))
        Assert.Equal(Site.ListURL, Browser.Location)
        ' Single fails on zero matches or on more than one, so exactly one level with that name
        ' was saved.
        Dim Row As DataRow = Site.Saved(Name).Rows.Cast(Of DataRow).Single()
        Dim StaffID As Object = Site.Query("SELECT StaffID FROM Staffs WHERE StaffCode='admin'").Rows(0)(0)
        ' Expected: promotion 1, range 10 to 20 as decimals, applied only in this level, not
        ' activated, 15 percent, other amounts 0, no coupon. The signed-in staff must appear in
        ' both the sub group's and the level's UpdateStaffID.
        Assert.Equal(New Object() {1, 10D, 20D, 1, 0, 15D, 0D, 0D, 0, 0, StaffID, StaffID},
                     {Row("PromotionID"), Row("PromotionLevelStart"), Row("PromotionLevelEnd"), Row("AppliedOnlyInCurrentLevel"), Row("Activated"), Row("PercentDiscount"),
                      Row("DiscountAmount"), Row("BonusProductAmount"), Row("AmountType"), Row("NextReceiptCouponVoucherTypeID"), Row("UpdateStaffID"), Row("LevelStaffID")})
    End Sub

    ''' <summary>
    ''' Each case gives the discount radio, its amount box (none for coupon only), the amount, and
    ''' the coupon type id, where 0 means no coupon.
    ''' </summary>
    <Theory>
    <InlineData("RdoType1", "txtPercent", "100", "0")>
    <InlineData("RdoType2", "txtAmount", "250", "2")>
    <InlineData("RdoType3", "txtBonus", "3", "1")>
    <InlineData("RdoType4", "", "", "2")>
    Public Sub AddedLevel_OpensForEditingWithEveryFieldAsSaved(ByVal Type As String, ByVal Box As String, ByVal Amount As String, ByVal Coupon As String)
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        Dim Fields As New List(Of String)(Level(Name, "DiscountType=" & Type))
        If Box <> "" Then Fields.Add(Box & "=" & Amount)
        ' Any coupon other than 0 ticks the check box and picks that coupon in the list.
        If Coupon <> "0" Then Fields.AddRange({"cbDiscountcoupon=on", "ddlDiscountcoupon=" & Coupon})
        Browser.Open(Site.AddForm)
        Assert.Equal(HttpStatusCode.Found, Browser.Post(Site.AddForm, "btAddPromo", Fields.ToArray()))
        Browser.Open(EditURL(Name))
        Assert.Equal({Name, "10", "20"}, {Browser.Value("txtPromotionPriceName"), Browser.Value("txtStart"), Browser.Value("txtEnd")})
        ' TextIDs labels item _0 Yes and item _1 No. So the posted RdoApplied=1 shows as
        ' RdoApplied_0, and RdoActivated=0 shows as RdoActivated_1.
        Assert.All({"RdoApplied_0", "RdoActivated_1", Type}, Sub(ID) Assert.Contains("checked", Browser.Input(ID)))
        If Box <> "" Then Assert.Equal(Amount, Browser.Value(Box))
        Assert.Equal(Coupon <> "0", Browser.Input("cbDiscountcoupon").Contains("checked"))
        ' With no coupon, nothing is selected and the failed match gives "". Otherwise the
        ' selected option's value must be the coupon id.
        Assert.Equal(If(Coupon = "0", "", Coupon), Regex.Match(Browser.Html, "<option selected=""selected"" value=""(\d+)""").Groups(1).Value)
        Assert.Equal("Update", Browser.Value("btUpdatePromo"))
        ' The edit form swaps the buttons: Update is shown and Add is not rendered.
        Assert.Equal("", Browser.Input("btAddPromo"))
    End Sub

    <Fact>
    Public Sub Update_ChangesBothRowsAndReturnsToTheList()
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        Dim NewName As String = Unique()
        Browser.Open(Site.AddForm)
        Browser.Post(Site.AddForm, "btAddPromo", Level(Name, "DiscountType=RdoType1", "txtPercent=15"))
        Dim URL As String = EditURL(Name)
        Browser.Open(URL)
        ' Changes every field: range 30 to 40, both flags flipped, type switched to an amount of
        ' 99, and coupon 2.
        Assert.Equal(HttpStatusCode.Found, Browser.Post(URL, "btUpdatePromo", "txtPromotionPriceName=" & NewName, "txtStart=30", "txtEnd=40", "RdoApplied=0", "RdoActivated=1",
                                                        "DiscountType=RdoType2", "txtAmount=99", "cbDiscountcoupon=on", "ddlDiscountcoupon=2"))
        Assert.Equal(Site.ListURL, Browser.Location)
        ' Finding exactly one row under the new name shows the existing sub group was renamed
        ' rather than a second level added.
        Dim Row As DataRow = Site.Saved(NewName).Rows.Cast(Of DataRow).Single()
        ' PercentDiscount reads 0 after the switch, so the earlier 15 is not kept alongside the
        ' new amount.
        Assert.Equal(New Object() {30D, 40D, 0, 1, 0D, 99D, 2},
                     {Row("PromotionLevelStart"), Row("PromotionLevelEnd"), Row("AppliedOnlyInCurrentLevel"), Row("Activated"), Row("PercentDiscount"), Row("DiscountAmount"),
                      Row("NextReceiptCouponVoucherTypeID")})
    End Sub

    <Fact>
    Public Sub Cancel_ReturnsToTheListAndSavesNothing()
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        Browser.Open(Site.AddForm)
        ' Cancel redirects to the list even though a complete, valid level was posted with it.
        Assert.Equal(HttpStatusCode.Found, Browser.Post(Site.AddForm, "btCanclePromo", Level(Name, "DiscountType=RdoType1", "txtPercent=15")))
        Assert.Equal(Site.ListURL, Browser.Location)
        Assert.Empty(Site.Saved(Name).Rows)
    End Sub

    <Fact>
    Public Sub LanguageLinks_KeepTheLevel_AndSwitchEveryText()
        Dim Browser As Site = Site.SignedIn()
        Browser.Open(Site.AddForm)
        ' On the add form, the language links carry no level id.
        Assert.DoesNotContain("PromotionLevelID", Browser.Span("LangList"))
        Browser.Open(EditLevel1)
        ' Hrefs are HTML-decoded so that &amp; compares as a plain &.
        Dim Links As String() = Regex.Matches(Browser.Span("LangList"), "href=""([^""]*)""").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
        ' Each link is the page's own query string with ToLangID appended, one per Languages row
        ' in LangID order.
        Assert.Equal({"Promotion_Level_Edit.aspx?PriceGroupID=1&NPromotionBaseOn=1&SubPriceGroupID=2&PromotionLevelID=1&ToLangID=1",
                      "Promotion_Level_Edit.aspx?PriceGroupID=1&NPromotionBaseOn=1&SubPriceGroupID=2&PromotionLevelID=1&ToLangID=2"}, Links)
        ' The links are relative to the Promotions folder, hence the prefix.
        Browser.Open("Promotions/" & Links(1))
        Assert.Contains("<meta charset=""utf-8""", Browser.Html)
        Assert.Equal({"ระดับโปรโมชั่น", "ชื่อระดับ", "เริ่ม", "สิ้นสุด", "ใช้เฉพาะในระดับนี้", "เปิดใช้งาน", "ส่วนลด", "คูปองในใบเสร็จถัดไป", "%", "บาท", "ชิ้น",
                      "สินค้าแถม", "คูปองเท่านั้น", "ให้คูปอง", "ใช่", "ไม่ใช่", "ใช่", "ไม่ใช่", "ยกเลิก"}, Texts(Browser))
        Assert.Equal({"บาท", "แก้ไข"}, {Browser.Span("lbStart"), Browser.Value("btUpdatePromo")})
        ' A ToLangID that is not a number keeps the language chosen before, so the Thai texts from
        ' the previous link remain.
        Browser.Open(EditLevel1 & "&ToLangID=x")
        Assert.Equal("ระดับโปรโมชั่น", Browser.Span("lb99"))
    End Sub

    <Fact>
    Public Sub LevelList_LinksEachLevelToItsEditPage_AndToAdd()
        Dim Browser As Site = Site.SignedIn()
        Assert.Equal(HttpStatusCode.OK, Browser.Open(Site.ListURL))
        ' The list's edit link puts NPromotionBaseOn after the level ids, and each & in the
        ' attribute appears as &amp;.
        Assert.Contains("<a href=""Promotion_Level_Edit.aspx?PriceGroupID=1&amp;SubPriceGroupID=2&amp;PromotionLevelID=1&amp;NPromotionBaseOn=1"">Buy 1000 to 4999</a>", Browser.Html)
        Assert.Contains("href=""Promotion_Level_Edit.aspx?PriceGroupID=1&amp;NPromotionBaseOn=1"">Add a level</a>", Browser.Html)
    End Sub

    ''' <summary>
    ''' Each row holds the button, extra fields joined by &amp;, the error span's id and its
    ''' message. Every check is yielded once for Add and once for Update, twelve cases in all.
    ''' </summary>
    Public Shared Iterator Function Refusals() As IEnumerable(Of Object())
        For Each Button As String In {"btAddPromo", "btUpdatePromo"}
            ' No discount type is chosen at all.
            Yield {Button, "", "ErrMsg1", "Please select at least one item."}
            ' A percentage of 101 is outside the accepted range.
            Yield {Button, "DiscountType=RdoType1&txtPercent=101", "ErrMsg2", "Must be greater than 0 less than 100."}
            Yield {Button, "DiscountType=RdoType2&txtAmount=0", "ErrMsg3", "Must be greater than 0."}
            Yield {Button, "DiscountType=RdoType3&txtBonus=0", "ErrMsg4", "Must be greater than 0."}
            Yield {Button, "DiscountType=RdoType4", "ErrMsg10", "Please select a discount coupon."}
            ' A ticked coupon box left on the placeholder 0 shows only an asterisk.
            Yield {Button, "DiscountType=RdoType1&txtPercent=5&cbDiscountcoupon=on&ddlDiscountcoupon=0", "ErrMsg5", "*"}
        Next
    End Function

    <Theory, MemberData(NameOf(Refusals))>
    Public Sub Checks_RefuseWithTheirMessage_AndSaveNothing(ByVal Button As String, ByVal Fields As String, ByVal ErrMsg As String, ByVal Message As String)
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        ' Update cases post to the seeded level and Add cases to the empty form. Each uses a fresh
        ' name, so a saved level would be found under it.
        Dim URL As String = If(Button = "btAddPromo", Site.AddForm, EditLevel1)
        Browser.Open(URL)
        ' Splitting on & turns the case's text into extra fields, and an empty string gives none.
        ' A refusal re-renders the page with 200 OK instead of redirecting.
        Assert.Equal(HttpStatusCode.OK, Browser.Post(URL, Button, Level(Name, Fields.Split("&"c, StringSplitOptions.RemoveEmptyEntries))))
        Assert.Equal(Message, Browser.Span(ErrMsg))
        ' On Update, the seeded level would only carry the fresh name if it had been saved, so an
        ' empty result shows it was not.
        Assert.Empty(Site.Saved(Name).Rows)
    End Sub

    <Fact>
    Public Sub DatabaseError_IsShownAndRolledBack()
        Dim Browser As Site = Site.SignedIn()
        Dim Name As String = Unique()
        Browser.Open(Site.AddForm)
        ' The start "ten" reaches the database as text. The page answers 200 and shows the
        ' MySqlException in ErrMsg.
        Assert.Equal(HttpStatusCode.OK, Browser.Post(Site.AddForm, "btAddPromo", "txtPromotionPriceName=" & Name, "txtStart=ten", "txtEnd=20", "DiscountType=RdoType1", "txtPercent=5"))
        Assert.Contains("MySqlException", Browser.Span("ErrMsg"))
        ' Queries PromotionPriceGroup directly rather than through Saved. The sub group insert
        ' runs before the failing level insert, and a join would hide a leftover sub group that
        ' has no level.
        Assert.Empty(Site.Query("SELECT * FROM PromotionPriceGroup WHERE PromotionPriceName=@p0", Name).Rows)
    End Sub
End Class
