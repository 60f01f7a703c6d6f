Imports Xunit

' The head office's database, and the return to the opener.
Public Class HqTests
    <Fact>
    Public Sub HqModeSearchesTheDatabaseOfTheOnlineMode()
        ' inventory_hq receives the same table structures as inventory, so the same queries run
        ' against both databases.
        Sql("CREATE DATABASE IF NOT EXISTS inventory_hq")
        For Each table In Tables
            Sql("CREATE TABLE IF NOT EXISTS inventory_hq." & table & " LIKE inventory." & table)
        Next
        Reset()
        Reset("inventory_hq")
        Doc("LOC1", T, 1, 1, 2)
        Doc("HQ1", T, 1, 1, 2, db:="inventory_hq")
        ' The ipconnection row points to inventory_hq, and property 17 set to 1 makes
        ' headHQOrBranch=1 list only the head office document. Setting the property to 0 brings
        ' back the local one.
        Sql("INSERT INTO ipconnection VALUES (1, '127.0.0.1', 'inventory_hq')")
        Sql("INSERT INTO programproperty VALUES (17, 1)")
        Dim query = "headHQOrBranch=1&requestFormID=RequestDocument&selInvID=1&documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2"
        Assert.Equal({"HQ1"}, Listed(GetPage(query)))
        Sql("UPDATE programproperty SET PropertyValue = 0")
        Assert.Equal({"LOC1"}, Listed(GetPage(query)))
    End Sub

    <Fact>
    Public Sub PackingManagementHandsTheOpenerThePackDocument()
        Reset()
        Dim html = GetPage("Action=5&requestFormID=PackingManagement&documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2&DocumentID=50&DocumentShopID=1")
        ' The hidden value is a quoted PackingManagement URL followed by window.close(). The close
        ' button's onclick assigns that value to the opener's location.
        Dim target = Attribute(Text.RegularExpressions.Regex.Match(html, "<input type=""hidden"" id=""hddCloseBrowser""[^>]*>").Value, "value")
        Assert.Equal("'PackingManagement.aspx?Action=2&DocumentID=50&DocumentShopID=1&OldDocumentID=50&OldDocumentShopID=1&LangID=2&StaffID=2&StaffRoleID=1" &
                     "&headHQOrBranch=0&DocumentTypeID=1002&TranferDocumentTypeID=0&InvenID=1';window.close();", target)
        Dim close = Text.RegularExpressions.Regex.Match(html, "<button[^>]*id=""DoCloseWindow""[^>]*>").Value
        Assert.Equal("javascript:window.parent.opener.document.location.href=" & target, Attribute(close, "onclick"))
    End Sub
End Class
