' Backs a page that adds or edits one promotion level: its name, start and end range, and one
' discount choice. The choices are percent, fixed amount, bonus product, or none with a
' next-receipt coupon. Page_Load gets the shared connection, applies the language from the query
' string and session, and fills labels through SetLanguage. On first load it binds the coupon list
' and, when a PromotionLevelID is given, copies the saved values into the form. The Add and Update
' handlers run the same validation, save inside a serializable transaction on that connection and
' redirect to Promotion_Level.aspx. Page_Unload closes the connection.
Imports System.IO
Imports System.Web.UI.WebControls
Imports BackOfficeClass.Configuration
Imports POSMySQL.GlobalFunctions
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Partial Public Class Promotions_Promotion_Level_Edit
    Inherits System.Web.UI.Page
    Dim INVC As System.Globalization.CultureInfo
    ''' <summary>
    ''' Replaced in Page_Load by the connection from EstablishConnection. GetCoupon and both save
    ''' handlers use that instance, so they rely on Page_Load having taken the authenticated branch.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    Dim objDB As New CDBUtil
    Dim Index As Integer = 0
    Dim Util As New UtilityFunction
    Dim getPageText As New DefaultText
    Dim getInfo As New CCategory
    Dim DateTimeUtil As New MyDateTime
    Dim getProp As New CPreferences
    Dim FormatDocNumber As New FormatText
    ''' <summary>
    ''' Loop counter shared by both loops in SetLanguage.
    ''' </summary>
    Dim z As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' For unauthenticated requests nothing is loaded, so the page renders with no connection,
        ' labels or data.
        If User.Identity.IsAuthenticated = False Then
        Else
            objCnn = objDB.EstablishConnection()
            Dim dt As DataTable
            Dim dt1 As DataTable
            Dim dt2 As DataTable
            Dim objL As DataTable
            Dim Lang As String
            Dim str As String = ""
            Dim CommandName As String
            dt = getProp.PropertyInfo(1, objCnn)
            ' A numeric ToLangID is stored in Session, so the chosen language carries over to
            ' later requests and pages.
            If (Request.QueryString("ToLangID") IsNot Nothing) Then
                If IsNumeric(Request.QueryString("ToLangID")) Then
                    Session("LangID") = Request.QueryString("ToLangID")
                End If
            End If
            dt2 = getProp.GetLangData(999, 2, -1, Request)
            Lang = Util.GetCultureByLangID(Session("LangID"), objCnn)
            CommandName = Path.GetFileName(Request.ServerVariables("SCRIPT_NAME"))
            ' Rebuilds the page's own query string so the language links return to the same
            ' context, e.g.
            ' "?PriceGroupID=5&NPromotionBaseOn=1&SubPriceGroupID=7&PromotionLevelID=3".
            Dim BackURL As String = "?PriceGroupID=" & Request.QueryString("PriceGroupID") & "&NPromotionBaseOn=" & Request.QueryString("NPromotionBaseOn") & "&SubPriceGroupID=" & Request.QueryString("SubPriceGroupID")
            If IsNumeric(Request.QueryString("PromotionLevelID")) Then
                BackURL = BackURL & "&PromotionLevelID=" & Request.QueryString("PromotionLevelID")
            End If
            ' str is passed to GetLang, and its contents are then shown in LangList as the
            ' language selector.
            dt1 = getProp.GetLang(str, objL, CommandName & BackURL, 0, 1, -1, Request, objCnn)
            Dim sFileName As String = "lang" & Session("LangID").ToString()
            Me.LangList.Text = str
            ' Must run before the NPromotionBaseOn branch below, because that branch copies the
            ' lb8 and lb9 texts that SetLanguage sets.
            SetLanguage()
            ' Cleared on every request, so a message shows only for the postback that set it.
            Me.ErrMsg.InnerHtml = ""
            Me.ErrMsg1.InnerHtml = ""
            Me.ErrMsg2.InnerHtml = ""
            Me.ErrMsg3.InnerHtml = ""
            Me.ErrMsg4.InnerHtml = ""
            Me.ErrMsg10.InnerHtml = ""
            ' Picks the unit caption shown beside start and end: 1 uses lb8's text, 2 uses lb9's,
            ' and any other value leaves both blank.
            If Request.QueryString("NPromotionBaseOn") = 1 Then
                Me.lbEnd.Text = Me.lb8.Text
                Me.lbStart.Text = Me.lb8.Text
            ElseIf Request.QueryString("NPromotionBaseOn") = 2 Then
                Me.lbEnd.Text = Me.lb9.Text
                Me.lbStart.Text = Me.lb9.Text
            Else
                Me.lbEnd.Text = ""
                Me.lbStart.Text = ""
            End If

            ' The list is bound only once and kept by view state on postbacks. The edit-mode
            ' selection below needs these items to exist.
            If Not Me.IsPostBack Then
                Call GetCoupon()
            End If


            ' A numeric PromotionLevelID means edit mode, which shows Update instead of Add.
            ' Without one the form stays empty for a new level.
            If IsNumeric(Request.QueryString("PromotionLevelID")) Then

                Me.btAddPromo.Visible = False
                Me.btUpdatePromo.Visible = True
                Dim PromotionLevels As DataTable
                Dim Promotionlevel As DataTable
                ' Discount settings come from the price-group row keyed by SubPriceGroupID. Start,
                ' end and the applied flag come from the Promotionlevels row. Rows(0) is read with
                ' no count check, so both lookups are expected to find a row.
                PromotionLevels = ClsPromotions.ClsPromotion.GetPromotionPriceGroupForEdit(objCnn, objDB, CInt(Request.QueryString("SubPriceGroupID")))
                Promotionlevel = objDB.List("SELECT * FROM Promotionlevels WHERE PromotionLevelID=" & CInt(Request.QueryString("PromotionLevelID")), objCnn)
                ' Filled only on first load so a postback keeps what the user typed.
                If Not Page.IsPostBack Then
                    If Not IsDBNull(PromotionLevels.Rows(0)("PromotionPriceName")) Then
                        Me.txtPromotionPriceName.Text = PromotionLevels.Rows(0)("PromotionPriceName")
                    End If

                    If Not IsDBNull(PromotionLevels.Rows(0)("Activated")) Then
                        Me.RdoActivated.SelectedValue = PromotionLevels.Rows(0)("Activated")
                    End If
                    ' The radio choice is derived from the stored numbers, e.g. PercentDiscount 10
                    ' with the others 0 checks RdoType1 and shows "10". "###0" shows whole numbers
                    ' only, so 12.6 appears as 13.
                    If PromotionLevels.Rows(0)("PercentDiscount") > 0 Then
                        Me.RdoType1.Checked = True
                        Me.txtPercent.Text = Format(PromotionLevels.Rows(0)("PercentDiscount"), "###0")
                    End If
                    If PromotionLevels.Rows(0)("DiscountAmount") > 0 Then
                        Me.RdoType2.Checked = True
                        Me.txtAmount.Text = Format(PromotionLevels.Rows(0)("DiscountAmount"), "###0")
                    End If
                    ' AmountType 4 is the marker the save handlers write for a bonus-product
                    ' level.
                    If PromotionLevels.Rows(0)("AmountType") = 4 And PromotionLevels.Rows(0)("BonusProductAmount") > 0 Then
                        Me.RdoType3.Checked = True
                        Me.txtBonus.Text = Format(PromotionLevels.Rows(0)("BonusProductAmount"), "###0")
                    End If


                    ' All three amounts at zero means the "none" choice, which the handlers only
                    ' accept together with a coupon.
                    If PromotionLevels.Rows(0)("PercentDiscount") = 0 And PromotionLevels.Rows(0)("DiscountAmount") = 0 And PromotionLevels.Rows(0)("BonusProductAmount") = 0 Then
                        RdoType4.Checked = True

                    End If
                    ' A positive voucher type ticks the coupon box and selects that id, which must
                    ' be among the items GetCoupon bound.
                    If PromotionLevels.Rows(0)("NextReceiptCouponVoucherTypeID") > 0 Then
                        cbDiscountcoupon.Checked = True
                        ddlDiscountcoupon.SelectedValue = PromotionLevels.Rows(0)("NextReceiptCouponVoucherTypeID")
                    End If

                    If Not IsDBNull(Promotionlevel.Rows(0)("PromotionLevelStart")) Then
                        Me.txtStart.Text = Format(Promotionlevel.Rows(0)("PromotionLevelStart"), "###0")
                    End If

                    If Not IsDBNull(Promotionlevel.Rows(0)("PromotionLevelEnd")) Then
                        Me.txtEnd.Text = Format(Promotionlevel.Rows(0)("PromotionLevelEnd"), "###0")
                    End If

                    If Not IsDBNull(Promotionlevel.Rows(0)("AppliedOnlyInCurrentLevel")) Then
                        Me.RdoApplied.SelectedValue = Promotionlevel.Rows(0)("AppliedOnlyInCurrentLevel")
                    End If

                End If
            End If
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Returns the connection that Page_Load opened to the pool.
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Loads captions from Resources\Language02.xml for the session language, using ListLangInfo
    ''' with a pair of group numbers. The whole body is in a Try, so one missing entry silently
    ''' stops every assignment after it.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim Hdr As Label
            Dim getClsLanguage As List(Of pRoMiSeLanguage.Language_Data)
            Dim sFileName As String = "Language02.xml"
            Dim LangFilePath As String = Request.PhysicalApplicationPath
            LangFilePath += "\Resources\"
            LangFilePath += sFileName
            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10001, 999, -1, Session("LangID"), LangFilePath)
            Me.lb99.Text = getClsLanguage(0).Lang
            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 1, -1, Session("LangID"), LangFilePath)
            ' Captions go by position to labels named lb0, lb1, … inside Promotionsub, e.g. the
            ' fifth entry goes to lb4. A label that isn't found gives Nothing, and the inner Try
            ' skips it.
            For z = 0 To getClsLanguage.Count - 1
                Hdr = CType(Me.Promotionsub.FindControl("lb" & z), Label)
                Try
                    Hdr.Text = getClsLanguage(z).Lang
                Catch ex As Exception
                End Try
            Next
            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 2, -1, Session("LangID"), LangFilePath)
            ' Fixed indexes 2 to 4. A shorter list throws here, and the outer Catch leaves all
            ' later captions untranslated.
            Me.RdoType4.Text = getClsLanguage(2).Lang
            Me.cbDiscountcoupon.Text = getClsLanguage(3).Lang
            Me.RdoType3.Text = getClsLanguage(4).Lang
            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(1, 1, -1, Session("LangID"), LangFilePath)
            ' The same captions label both RdoApplied and RdoActivated in item order. Entries
            ' beyond either list's item count raise an error that is skipped.
            For z = 0 To getClsLanguage.Count - 1
                Try
                    Me.RdoApplied.Items(z).Text = getClsLanguage(z).Lang
                    Me.RdoActivated.Items(z).Text = getClsLanguage(z).Lang
                Catch ex As Exception
                End Try
            Next

            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(3, 1, -1, Session("LangID"), LangFilePath)
            ' lb8 and lb9 hold the unit captions that Page_Load copies to lbStart and lbEnd. Index
            ' 1 also feeds lbb1.
            Me.lb8.Text = getClsLanguage(1).Lang
            Me.lb9.Text = getClsLanguage(2).Lang
            Me.lbb0.Text = getClsLanguage(0).Lang
            Me.lbb1.Text = getClsLanguage(1).Lang
            Me.lbb3.Text = getClsLanguage(2).Lang

            getClsLanguage = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(2, 1, -1, Session("LangID"), LangFilePath)
            Me.btAddPromo.Text = getClsLanguage(0).Lang
            Me.btCanclePromo.Text = getClsLanguage(1).Lang
            Me.btUpdatePromo.Text = getClsLanguage(2).Lang

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Validates the form and inserts a new level. Discount types that aren't chosen keep their
    ''' default of 0 in the saved row.
    ''' </summary>
    Protected Sub btAddPromo_Click(sender As Object, e As EventArgs) Handles btAddPromo.Click
        Dim trans As MySqlTransaction
        Dim Percent As Integer
        Dim Amount As Integer
        Dim Bonus As Integer
        Dim AmountType As Integer
        Dim VoucherTypeID As Integer
        Percent = 0
        Amount = 0
        Bonus = 0
        AmountType = 0
        VoucherTypeID = 0
        ' At least one of the four radio buttons must be checked.
        If RdoType1.Checked = False And RdoType2.Checked = False And RdoType3.Checked = False And RdoType4.Checked = False Then
            ErrMsg1.InnerHtml = "Please select at least one item."
            Exit Sub
        Else
            If RdoType1.Checked = True Then
                If IsNumeric(txtPercent.Text) = False Then
                    ErrMsg2.InnerHtml = "Must be greater than 0 less than 100."
                    Exit Sub
                Else
                    ' The accepted range is greater than 0 once rounded as below, and up to 100
                    ' inclusive.
                    If Math.Round(CDbl(txtPercent.Text)) <= 0 Or CDbl(txtPercent.Text) > 100 Then
                        ErrMsg2.InnerHtml = "Must be greater than 0 less than 100."
                        Exit Sub
                    Else
                        ' Assigning the text to an Integer rounds it, e.g. "12.4" is stored as 12.
                        ' Because of the rounded check above, "0.4" is rejected while "0.6" passes
                        ' and is stored as 1.
                        Percent = txtPercent.Text
                    End If
                End If
            End If
            If RdoType2.Checked = True Then
                If IsNumeric(txtAmount.Text) = False Then
                    ErrMsg3.InnerHtml = "Must be greater than 0."
                    Exit Sub
                Else
                    If Math.Round(CDbl(txtAmount.Text)) <= 0 Then
                        ErrMsg3.InnerHtml = "Must be greater than 0."
                        Exit Sub
                    Else
                        Amount = txtAmount.Text
                    End If
                End If
            End If
            If RdoType3.Checked = True Then
                If IsNumeric(txtBonus.Text) = False Then
                    ErrMsg4.InnerHtml = "Must be greater than 0."
                    Exit Sub
                Else
                    If Math.Round(CDbl(txtBonus.Text)) <= 0 Then
                        ErrMsg4.InnerHtml = "Must be greater than 0."
                        Exit Sub
                    Else
                        Bonus = txtBonus.Text
                        ' Marks the level as bonus-product. Page_Load checks for this same 4 when
                        ' reloading.
                        AmountType = 4
                    End If
                End If
            End If

            ' Choosing "none" is valid only when a coupon is also ticked.
            If RdoType4.Checked = True Then
                If cbDiscountcoupon.Checked = False Then
                    ErrMsg10.InnerHtml = "Please select a discount coupon."
                    Exit Sub
                End If
            End If
            If cbDiscountcoupon.Checked = True Then
                ' Value 0 is the "-- Select --" placeholder that GetCoupon inserts, so it means no
                ' coupon was picked.
                If ddlDiscountcoupon.SelectedValue = 0 Then
                    ErrMsg5.InnerHtml = "*"
                    Exit Sub
                Else
                    VoucherTypeID = ddlDiscountcoupon.SelectedValue
                End If
            End If

            ' Insert and commit run on the page's shared connection. The False flag on Redirect
            ' lets the response continue, so no abort exception reaches the Catch after Commit.
            trans = objCnn.BeginTransaction(IsolationLevel.Serializable)
            Try
                ClsPromotions.ClsPromotion.InsertPromotionLevel(objCnn, objDB, trans, Request.QueryString("PriceGroupID"), txtPromotionPriceName.Text, txtStart.Text, txtEnd.Text, Percent, Amount, Bonus, AmountType, _
                                                                RdoApplied.SelectedValue, RdoActivated.SelectedValue, VoucherTypeID, Session("StaffID"))
                trans.Commit()
                Response.Redirect("../Promotions/Promotion_Level.aspx?PriceGroupID=" & Request.QueryString("PriceGroupID") & "&NPromotionBaseOn=" & Request.QueryString("NPromotionBaseOn"), False)
            Catch ex As Exception
                ' On failure the exception text is shown and the transaction rolled back, leaving
                ' the form filled for correction.
                ErrMsg.InnerHtml = ex.ToString()
                trans.Rollback()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns to the level list without saving, keeping the PriceGroupID and NPromotionBaseOn
    ''' context.
    ''' </summary>
    Protected Sub btCanclePromo_Click(sender As Object, e As EventArgs) Handles btCanclePromo.Click
        Response.Redirect("../Promotions/Promotion_Level.aspx?PriceGroupID=" & Request.QueryString("PriceGroupID") & "&NPromotionBaseOn=" & Request.QueryString("NPromotionBaseOn"))
    End Sub

    ''' <summary>
    ''' Same validation as btAddPromo_Click. The only difference is the save call, which passes
    ''' SubPriceGroupID and PromotionLevelID to UpdatePromotionLevel to change the existing row.
    ''' </summary>
    Protected Sub btUpdatePromo_Click(sender As Object, e As EventArgs) Handles btUpdatePromo.Click

        Dim trans As MySqlTransaction
        Dim Percent As Integer
        Dim Amount As Integer
        Dim Bonus As Integer
        Dim AmountType As Integer
        Dim VoucherTypeID As Integer
        Percent = 0
        Amount = 0
        Bonus = 0
        AmountType = 0
        VoucherTypeID = 0
        If RdoType1.Checked = False And RdoType2.Checked = False And RdoType3.Checked = False And RdoType4.Checked = False Then
            ErrMsg1.InnerHtml = "Please select at least one item."
            Exit Sub
        Else
            If RdoType1.Checked = True Then
                If IsNumeric(txtPercent.Text) = False Then
                    ErrMsg2.InnerHtml = "Must be greater than 0 less than 100."
                    Exit Sub
                Else
                    If Math.Round(CDbl(txtPercent.Text)) <= 0 Or CDbl(txtPercent.Text) > 100 Then
                        ErrMsg2.InnerHtml = "Must be greater than 0 less than 100."
                        Exit Sub
                    Else
                        Percent = txtPercent.Text
                    End If
                End If
            End If
            If RdoType2.Checked = True Then
                If IsNumeric(txtAmount.Text) = False Then
                    ErrMsg3.InnerHtml = "Must be greater than 0."
                    Exit Sub
                Else
                    If Math.Round(CDbl(txtAmount.Text)) <= 0 Then
                        ErrMsg3.InnerHtml = "Must be greater than 0."
                        Exit Sub
                    Else
                        Amount = txtAmount.Text
                    End If
                End If
            End If
            If RdoType3.Checked = True Then
                If IsNumeric(txtBonus.Text) = False Then
                    ErrMsg4.InnerHtml = "Must be greater than 0."
                    Exit Sub
                Else
                    If Math.Round(CDbl(txtBonus.Text)) <= 0 Then
                        ErrMsg4.InnerHtml = "Must be greater than 0."
                        Exit Sub
                    Else
                        Bonus = txtBonus.Text
                        AmountType = 4
                    End If
                End If
            End If

            If RdoType4.Checked = True Then
                If cbDiscountcoupon.Checked = False Then
                    ErrMsg10.InnerHtml = "Please select a discount coupon."
                    Exit Sub
                End If
            End If
            If cbDiscountcoupon.Checked = True Then
                If ddlDiscountcoupon.SelectedValue = 0 Then
                    ErrMsg5.InnerHtml = "*"
                    Exit Sub
                Else
                    VoucherTypeID = ddlDiscountcoupon.SelectedValue
                End If
            End If

            ' Like the insert path, commit comes before the non-aborting redirect. Any error rolls
            ' back and leaves the user on the page.
            trans = objCnn.BeginTransaction(IsolationLevel.Serializable)
            Try
                ClsPromotions.ClsPromotion.UpdatePromotionLevel(objCnn, objDB, trans, Request.QueryString("SubPriceGroupID"), Request.QueryString("PromotionLevelID"), txtPromotionPriceName.Text, txtStart.Text, txtEnd.Text, Percent, Amount, Bonus, AmountType, _
                                                                RdoApplied.SelectedValue, RdoActivated.SelectedValue, VoucherTypeID, Session("StaffID"))
                trans.Commit()
                Response.Redirect("../Promotions/Promotion_Level.aspx?PriceGroupID=" & Request.QueryString("PriceGroupID") & "&NPromotionBaseOn=" & Request.QueryString("NPromotionBaseOn"), False)
            Catch ex As Exception
                ErrMsg.InnerHtml = ex.ToString()
                trans.Rollback()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Binds voucher names and VoucherTypeID values from GetVoucherCouponLastReciept, called with 4
    ''' and 2 and an empty VHNo.
    ''' </summary>
    Sub GetCoupon()
        Dim dt As DataTable
        Dim VHNo As String = ""
        dt = ClsPromotions.ClsPromotion.GetVoucherCouponLastReciept(objCnn, objDB, 4, 2, VHNo)

        ddlDiscountcoupon.DataTextField = "VHName"
        ddlDiscountcoupon.DataValueField = "VoucherTypeID"
        ddlDiscountcoupon.DataSource = dt
        ddlDiscountcoupon.DataBind()
        ' The placeholder goes in after DataBind so the bind doesn't remove it. Its value 0 is
        ' what both save handlers treat as "no coupon".
        ddlDiscountcoupon.Items.Insert(0, " -- Select -- ")
        ddlDiscountcoupon.Items(0).Value = 0
    End Sub
End Class
