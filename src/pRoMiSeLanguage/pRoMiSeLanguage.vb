Imports System.Xml.Linq

Namespace pRoMiSeLanguage
    Public Class Language_Data
        Public Property Lang As String
    End Class

    ' Reads the texts of a form from a language file laid out as
    ' <Form ID=".."><Group ID=".."><Item ID=".."><Lang ID="..">text</Lang></Item></Group></Form>.
    Public Class pRoMiSeLanguage
        ' item -1 gives every item of the group, in the order of their IDs.
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal groupID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal path As String) As List(Of Language_Data)
            Dim doc As XDocument = XDocument.Load(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
            Dim items = From form In doc.Root.Elements("Form") Where CInt(form.@ID) = formID
                        From grp In form.Elements("Group") Where CInt(grp.@ID) = groupID
                        From item In grp.Elements("Item") Where itemID = -1 OrElse CInt(item.@ID) = itemID
                        Order By CInt(item.@ID)
                        From text In item.Elements("Lang") Where CInt(text.@ID) = langID
                        Select New Language_Data With {.Lang = text.Value}
            Return items.ToList()
        End Function
    End Class
End Namespace
