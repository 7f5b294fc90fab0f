Namespace pRoMiSeLanguage
    Public Class pRoMiSeLanguage
        ''' <summary>
        ''' The texts of one form and group in one language, in the file's order. TextID -1 gives
        ''' all of them.
        ''' </summary>
        Public Shared Function ListLangInfo(ByVal FormID As Integer, ByVal GroupID As Integer, ByVal TextID As Integer, ByVal LangID As Integer, ByVal FileName As String) As List(Of Language_Data)
            Dim Texts As New List(Of Language_Data)
            For Each Text As XElement In XDocument.Load(FileName).Root.Elements("Text")
                If Text.@FormID = FormID And Text.@GroupID = GroupID And Text.@LangID = LangID And (TextID = -1 Or Text.@TextID = TextID) Then
                    Texts.Add(New Language_Data With {.Lang = Text.Value})
                End If
            Next
            Return Texts
        End Function
    End Class
End Namespace
