Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace BackOfficeClass.Configuration
    Public Class CPreferences
        Public Function PropertyInfo(ByVal PropertyID As Integer, ByVal objCnn As MySqlConnection) As DataTable
            Return New CDBUtil().List("SELECT * FROM Property WHERE PropertyID=@p0", objCnn, PropertyID)
        End Function

        ''' <summary>
        ''' The texts of one form and group (TextID -1: all of them) in the session's language, read
        ''' from Resources\Language02.xml, one row a text with its column Lang.
        ''' </summary>
        Public Function GetLangData(ByVal FormID As Integer, ByVal GroupID As Integer, ByVal TextID As Integer, ByVal Request As HttpRequest) As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("Lang")
            For Each Text As pRoMiSeLanguage.Language_Data In pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(FormID, GroupID, TextID, Request.RequestContext.HttpContext.Session("LangID"), Request.PhysicalApplicationPath & "\Resources\Language02.xml")
                dt.Rows.Add(Text.Lang)
            Next
            Return dt
        End Function

        ''' <summary>
        ''' Returns the languages, and puts into str one link a language: URL with ToLangID added.
        ''' objL gets the texts of FormID, GroupID and TextID in the session's language.
        ''' </summary>
        Public Function GetLang(ByRef str As String, ByRef objL As DataTable, ByVal URL As String, ByVal FormID As Integer, ByVal GroupID As Integer, ByVal TextID As Integer, ByVal Request As HttpRequest, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As DataTable = New CDBUtil().List("SELECT LangID, LangName FROM Languages ORDER BY LangID", objCnn)
            objL = GetLangData(FormID, GroupID, TextID, Request)
            For Each Row As DataRow In dt.Rows
                str &= "<a href=""" & HttpUtility.HtmlAttributeEncode(URL & "&ToLangID=" & Row("LangID")) & """>" & HttpUtility.HtmlEncode(Row("LangName")) & "</a> "
            Next
            Return dt
        End Function
    End Class
End Namespace
