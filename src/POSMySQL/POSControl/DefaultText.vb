Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Declares no members, so an instance holds no state and does nothing.
    ''' </summary>
    Public Class DefaultText
    End Class
End Namespace
