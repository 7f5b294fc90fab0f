Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Opens connections with the Web.config string and runs SQL on them. Values are passed as
    ''' @p0, @p1, ... in the order given.
    ''' </summary>
    Public Class CDBUtil
        ''' <summary>
        ''' Opens the connection before returning it, so the caller gets a live connection and must
        ''' close it.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            ' If configuration has no "POSMySQL" entry, the lookup returns Nothing and reading
            ' ConnectionString throws.
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' Runs without a transaction. Fill opens a closed objCnn and closes it again, but leaves
        ''' an open one open.
        ''' </summary>
        Public Function List(ByVal SQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Dim Adapter As New MySqlDataAdapter(Command(SQL, objCnn, Nothing, Values))
            Adapter.Fill(dt)
            Return dt
        End Function

        ''' <summary>
        ''' Returns the number of rows the statement affected. Pass Nothing as trans to run outside
        ''' a transaction.
        ''' </summary>
        Public Function Execute(ByVal SQL As String, ByVal objCnn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal ParamArray Values() As Object) As Integer
            Return Command(SQL, objCnn, trans, Values).ExecuteNonQuery()
        End Function

        Private Function Command(ByVal SQL As String, ByVal objCnn As MySqlConnection, ByVal trans As MySqlTransaction, ByVal Values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(SQL, objCnn, trans)
            ' Values(i) binds to @p followed by i. The SQL must therefore name its parameters @p0,
            ' @p1 and so on in the order the values are given.
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Return cmd
        End Function
    End Class
End Namespace
