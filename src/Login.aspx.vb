Imports System.Web.Security
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

''' <summary>
''' The back office's sign-in: a staff code and password checked against Staffs. It keeps the
''' staff's id and language in the session for the pages behind it.
''' </summary>
Partial Public Class Login
    Inherits System.Web.UI.Page
    Protected WithEvents txtStaffCode As TextBox
    Protected WithEvents txtPassword As TextBox
    Protected WithEvents btLogin As Button
    Protected WithEvents ErrMsg As HtmlGenericControl

    Protected Sub btLogin_Click(sender As Object, e As EventArgs) Handles btLogin.Click
        Dim objDB As New CDBUtil
        Dim objCnn As MySqlConnection = objDB.EstablishConnection()
        Dim dt As DataTable = objDB.List("SELECT StaffID, LangID FROM Staffs WHERE StaffCode=@p0 AND StaffPassword=SHA2(@p1, 256)", objCnn, txtStaffCode.Text, txtPassword.Text)
        objCnn.Close()
        If dt.Rows.Count = 0 Then
            ErrMsg.InnerHtml = "Wrong staff code or password."
        Else
            Session("StaffID") = dt.Rows(0)("StaffID")
            Session("LangID") = dt.Rows(0)("LangID")
            FormsAuthentication.RedirectFromLoginPage(txtStaffCode.Text, False)
        End If
    End Sub
End Class
