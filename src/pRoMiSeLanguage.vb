Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Property Lang As String
    End Class

    Public Class pRoMiSeLanguage

        'the texts of a form's section in one language, in their order; textID -1 gives all of them
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal sectionID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal filePath As String) As List(Of Language_Data)
            Dim list As New List(Of Language_Data)
            ' For form 3 and section 2 the path is /Language/Form[@ID=3]/Section[@ID=2]/Text. A
            ' textID other than -1 narrows it to that one Text.
            Dim path As String = String.Format("/Language/Form[@ID={0}]/Section[@ID={1}]/Text", formID, sectionID)
            If textID <> -1 Then path &= String.Format("[@ID={0}]", textID)
            For Each text As XElement In XDocument.Load(filePath).XPathSelectElements(path)
                ' Takes the first Lang child whose ID attribute equals langID. A Text without one
                ' gives Lang Nothing, which GetLangText replaces with its default. The file is
                ' loaded again on every call.
                list.Add(New Language_Data With {.Lang = text.Elements("Lang").Where(Function(l) l.@ID = CStr(langID)).Select(Function(l) l.Value).FirstOrDefault()})
            Next
            Return list
        End Function

    End Class

End Namespace
