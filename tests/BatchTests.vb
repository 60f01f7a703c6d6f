Imports POSMySQL.POSControl
Imports Xunit

' Adding request documents to a batch, and printing batches.
Public Class BatchTests
    ''' <summary>
    ''' The batch ID is appended to this query, so AddTo &amp; "50" opens the add page for batch 50.
    ''' </summary>
    Private Const AddTo As String = "Action=5&documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2&requestFormID=RequestBatch&DocumentShopID=1&DocumentID="

    <Fact>
    Public Sub AddPutsTheCheckedRequestsIntoTheBatch()
        Reset()
        Batch(50, "B50", T, 1, 1)
        Batch(51, "B51", T, 1, 1)
        Dim first = Doc("IN1", T, 2, 2, 1)
        Dim second = Doc("IN2", T, 3, 3, 1)
        Sql("INSERT INTO documentbatchdetail VALUES (51, 1, @doc, 1)", "@doc", Doc("OUT1", T, 2, 2, 1))
        Doc("OUT2", T, 1, 2, 1)
        Doc("OUT3", T, 2, 1, 2)
        Dim html = GetPage(AddTo & "50")
        ' At first only IN1 and IN2 are listed. Selecting every inventory in ddlInv and searching
        ' again also shows OUT3, while OUT1, already held by batch 51, stays out.
        Assert.Equal({"IN1", "IN2"}, Listed(html))
        Assert.Equal({"IN1", "IN2", "OUT3"}, Listed(Body(PostBack(AddTo & "50", html, "__EVENTTARGET", "btnSearchDocument", "ddlInv", SelectAll))))
        ' Each chk value is "documentID-shopID". A successful add answers with a redirect (302).
        Dim response = PostBack(AddTo & "50", html, "__EVENTTARGET", "DoAddRequestDocumentToBatch", "chk", first & "-1", "chk", second & "-1")
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        ' Both checked requests are now in batch 50 of shop 1, so the page lists nothing left to
        ' add.
        Assert.Equal(2, Count("SELECT COUNT(*) FROM documentbatchdetail WHERE BatchID = 50 AND BatchShopID = 1"))
        Assert.Empty(Listed(GetPage(AddTo & "50")))
    End Sub

    <Fact>
    Public Sub AddToAnUnknownBatchShowsWhy()
        Reset()
        Dim id = Doc("IN1", T, 2, 2, 1)
        ' Batch 99 does not exist, so the reason appears in msgResponse and no detail row is
        ' written.
        Dim html = Body(PostBack(AddTo & "99", GetPage(AddTo & "99"), "__EVENTTARGET", "DoAddRequestDocumentToBatch", "chk", id & "-1"))
        Assert.Contains("<span id=""msgResponse"">Batch 99-1 does not exist.</span>", html)
        Assert.Equal(0, Count("SELECT COUNT(*) FROM documentbatchdetail"))
    End Sub

    <Fact>
    Public Sub ADocumentGoesIntoOneBatchOnly()
        Reset()
        Dim id = Doc("IN1", T, 2, 2, 1)
        Dim inv As New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil, Connection(), 1, 1, 2)
        Dim text = ""
        Assert.True(inv.RequestPrepareBatch_AddDocumentDataInToBatch(id, 1, New POSInventoryPOROModule.RequestAndPrepareBatch_Data With {.DocumentBatchID = 50, .DocumentShopID = 1}, text))
        ' The second add targets another batch and is refused, and the row in batch 50 stays the
        ' only one.
        Assert.False(inv.RequestPrepareBatch_AddDocumentDataInToBatch(id, 1, New POSInventoryPOROModule.RequestAndPrepareBatch_Data With {.DocumentBatchID = 51, .DocumentShopID = 1}, text))
        Assert.Equal("Document " & id & "-1 is already in a batch.", text)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM documentbatchdetail WHERE BatchID = 50"))
    End Sub

    <Fact>
    Public Sub PrintRedirectsToTheReportOfTheCheckedBatches()
        Reset()
        Batch(50, "IN1", T, 1, 1)
        Batch(51, "IN2", T, 1, 1)
        Dim query = "Action=10&documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2&requestFormID=RequestBatch"
        Dim html = GetPage(query)
        Assert.Equal({"IN1", "IN2"}, Listed(html))
        Assert.Contains("name=""chk"" value=""51-1""", html)
        ' Each chk value here is "batchID-shopID", the same form the page renders, for example
        ' "51-1".
        Dim response = PostBack(query, html, "__EVENTTARGET", "DoPrintDocTransfer", "chk", "50-1", "chk", "51-1")
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        ' The report URL carries only the query values; the checked batch IDs do not appear in it.
        Assert.Equal("/Report/CrDocRequestAndTransfer.aspx?0=0&LangID=2&StaffID=2&StaffRoleID=1&headHQOrBranch=0&DocumentTypeID=1002&TranferDocumentTypeID=0&InvenID=1",
                     response.Headers.Location.OriginalString)
    End Sub
End Class
