Namespace pRoMiSeLanguage
    ''' <summary>
    ''' Holds one translated text, which ListLangInfo fills from an element's value.
    ''' </summary>
    Public Class Language_Data
        Public Property Lang As String
    End Class
End Namespace
