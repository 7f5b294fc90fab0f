Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Declares no members, so an instance holds no state and does nothing.
    ''' </summary>
    Public Class CCategory
    End Class
End Namespace
