Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSMySQL.GlobalFunctions
    Public Class UtilityFunction
        ''' <summary>
        ''' The culture name (such as en-US) of one language.
        ''' </summary>
        Public Function GetCultureByLangID(ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As String
            Dim dt As DataTable = New CDBUtil().List("SELECT Culture FROM Languages WHERE LangID=@p0", objCnn, LangID)
            If dt.Rows.Count = 0 Then Return ""
            Return dt.Rows(0)("Culture")
        End Function
    End Class
End Namespace
