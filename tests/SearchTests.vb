Imports Xunit

' The default search, its criteria, paging, the inventory lists, Back and the languages.
Public Class SearchTests
    ''' <summary>
    ''' There is no Action parameter, so the page opens in its default search. The values match Mode
    ''' in ModeTests.
    ''' </summary>
    Private Const Open As String = "documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2&requestFormID=TransferDocument"

    <Fact>
    Public Sub OpenListsTheRoleInventoriesAndTheMatchingDocuments()
        Reset()
        ' These rows belong to type 9 and to role 2, so neither may add an entry to role 1's
        ' ddlInv.
        Sql("INSERT INTO staffroleinventory VALUES (1, 9, 4), (2, @t, 3)", "@t", T)
        ' Only IN1 and IN2 match the defaults. OUT1 is type 9, OUT2 has status 2, OUT3 lies 40
        ' days back, OUT4 three days ahead, OUT5 starts at inventory 2 and OUT6 goes to 4.
        Dim id = Doc("IN1", T, 1, 1, 2)
        Doc("IN2", T, 1, 1, 3, days:=2)
        Doc("OUT1", 9, 1, 1, 2)
        Doc("OUT2", T, 2, 1, 2)
        Doc("OUT3", T, 1, 1, 2, days:=-40)
        Doc("OUT4", T, 1, 1, 2, days:=3)
        Doc("OUT5", T, 1, 2, 1)
        Doc("OUT6", T, 1, 1, 4)
        Dim html = GetPage(Open)
        Assert.Equal({"Select All:", "Main store", "Branch A"}, Options(html, "ddlInv"))
        ' The to-list comes from the inventoryview rows of inventory 1, so it holds inventories 2
        ' and 3 under the page's own "Selete:" caption.
        Assert.Equal({"Selete:", "Branch A", "Branch B"}, Options(html, "ddlToInv"))
        Assert.Equal({"All", "Working", "Approved", "In progress", "Finished", "Cancelled"}, Options(html, "ddlDocumentStatus"))
        Assert.Equal("1", Selected(html, "ddlDocumentStatus"))
        Assert.Equal({CStr(Now.Year - 1), CStr(Now.Year), CStr(Now.Year + 1)}, Options(html, "RdoDoce_DdlYear"))
        Assert.Equal({"1", CStr(Now.Month), CStr(Now.Year)}, {Selected(html, "RdoDocs_DdlDay"), Selected(html, "RdoDocs_DdlMonth"), Selected(html, "RdoDocs_DdlYear")})
        ' The default period runs from the 1st of this month to two days ahead. IN2 at +2 falls
        ' inside it and OUT4 at +3 does not.
        Dim due = Now.AddDays(2)
        Assert.Equal({CStr(due.Day), CStr(due.Month), CStr(due.Year)}, {Selected(html, "RdoDoce_DdlDay"), Selected(html, "RdoDoce_DdlMonth"), Selected(html, "RdoDoce_DdlYear")})
        Assert.Equal({"IN1", "IN2"}, Listed(html))
        Dim links = Net.WebUtility.HtmlDecode(Results(html))
        Assert.Contains("window.parent.opener.document.location.href='TransferDocument.aspx?Action=2&", links)
        Assert.Contains("&DocumentID=" & id & "&DocumentShopID=1&", links)
    End Sub

    <Fact>
    Public Sub SearchUsesTheChosenCriteriaAndDeliveryBoxes()
        Reset()
        ' The posted criteria are status 2, destination 2 and a start 45 days back. That keeps IN1
        ' (-40) and drops OUT3 (-60), while OUT1 fails on status and OUT2 on destination.
        Doc("IN1", T, 2, 1, 2, days:=-40, delivery:=True)
        Doc("IN2", T, 2, 1, 2)
        Doc("OUT1", T, 1, 1, 2, delivery:=True)
        Doc("OUT2", T, 2, 1, 3, delivery:=True)
        Doc("OUT3", T, 2, 1, 2, days:=-60, delivery:=True)
        Dim html = GetPage(Open)
        Dim start = Now.AddDays(-45)
        Dim criteria = {"__EVENTTARGET", "btnSearchDocument", "ddlDocumentStatus", "2", "ddlToInv", "2",
                        "RdoDocs_DdlDay", CStr(start.Day), "RdoDocs_DdlMonth", CStr(start.Month), "RdoDocs_DdlYear", CStr(start.Year)}
        ' PostBack sends no checkbox that the fields do not name, so each call sets both boxes.
        ' Delivery alone keeps only IN1; adding the no-delivery box, or leaving both out, returns
        ' IN2 as well.
        Assert.Equal({"IN1"}, Listed(Body(PostBack(Open, html, criteria.Concat({"chkDelivery", "on"}).ToArray()))))
        Assert.Equal({"IN1", "IN2"}, Listed(Body(PostBack(Open, html, criteria.Concat({"chkDelivery", "on", "chkIncludeNoDelivery", "on"}).ToArray()))))
        Assert.Equal({"IN1", "IN2"}, Listed(Body(PostBack(Open, html, criteria))))
    End Sub

    <Fact>
    Public Sub PageTwoShowsTheRowsAfter500()
        Reset()
        ' Inserts 502 rows, one per value of seq_1_to_502, numbered P1 to P502. All of them match
        ' the default search.
        Sql("INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, InventoryID, ToInventoryID)" &
            " SELECT seq, 1, @t, CONCAT('P', seq), CURDATE(), 1, 1, 2 FROM seq_1_to_502", "@t", T)
        Dim html = GetPage(Open)
        ' A page holds 500 rows, so 502 rows give two entries in ddlDisplay. The double space is
        ' part of the page's text.
        Assert.Contains("View  1-500 of 502", html)
        Assert.Equal({"1", "2"}, Options(html, "ddlDisplay"))
        Dim page2 = Body(PostBack(Open, html, "ddlDisplay", "2"))
        Assert.Contains("View  501-502 of 502", page2)
        ' The P numbers are not matched by Listed's pattern, so the link texts are checked
        ' directly. P500 must stay on page one.
        Assert.Contains(">P501</a>", page2)
        Assert.DoesNotContain(">P500</a>", page2)
    End Sub

    <Fact>
    Public Sub ChangingTheFromInventoryRefillsTheToInventories()
        Reset()
        ' Naming ddlInv as the event target posts the change the way an auto postback would. In
        ' inventoryview, inventory 2 only reaches inventory 1.
        Dim html = Body(PostBack(Open, GetPage(Open), "__EVENTTARGET", "ddlInv", "ddlInv", "2"))
        Assert.Equal({"Selete:", "Main store"}, Options(html, "ddlToInv"))
    End Sub

    <Fact>
    Public Sub BackRedirectsToTheDocument()
        Reset()
        Dim query = Open & "&DocumentID=7&DocumentShopID=3"
        ' The client does not follow redirects, so the 302 and its Location can be read.
        ' DocumentID and DocumentShopID are carried over from the query.
        Dim response = PostBack(query, GetPage(query), "__EVENTTARGET", "btnBack")
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/TransferDocument.aspx?Action=1&LangID=2&StaffID=2&StaffRoleID=1&headHQOrBranch=0&DocumentTypeID=1002&TranferDocumentTypeID=0&InvenID=1&DocumentID=7&DocumentShopID=3",
                     response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub LangID1ShowsThai()
        Reset()
        Dim html = GetPage(Open.Replace("LangID=2", "LangID=1"))
        ' LangID=1 switches the labels, headers and month names to Thai.
        Assert.Contains(">ค้นหา</button>", html)
        Assert.Contains("<span id=""lb5"">สถานะ</span>", html)
        Assert.Contains(">เลขที่เอกสาร</th>", html)
        Assert.Equal("มกราคม", Options(html, "RdoDocs_DdlMonth")(0))
    End Sub
End Class
