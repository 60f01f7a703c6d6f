Imports Xunit

' The searches of Action 4, 6, 7, 8 and 9.
Public Class ModeTests
    ''' <summary>
    ''' Request (1001) and Receive (1003) are document types other than T; Doc writes them to
    ''' DocumentTypeID so that each mode's type filter can be checked.
    ''' </summary>
    Private Const Request As Integer = 1001
    Private Const Receive As Integer = 1003

    ''' <summary>
    ''' Every mode uses T as documentTypeID, with inventory 1 and staff role 1. Action8 swaps the
    ''' type for Receive by replacing text, so this exact substring must stay.
    ''' </summary>
    Private Shared Function Mode(ByVal action As Integer) As String
        Return "Action=" & action & "&documentTypeID=1002&InvenID=1&StaffRoleID=1&LangID=2&requestFormID=TransferDocument"
    End Function

    <Fact>
    Public Sub Action4ListsRequestsTowardsTheSelectedInventory()
        Reset()
        ' By default only IN1 matches. IN2 has status 3, OUT1 has status 1, OUT2 has type T, OUT3
        ' goes to inventory 2 and OUT4 comes from inventory 4.
        Doc("IN1", Request, 2, 2, 1)
        Doc("IN2", Request, 3, 3, 1, delivery:=True)
        Doc("OUT1", Request, 1, 2, 1)
        Doc("OUT2", T, 2, 2, 1)
        Doc("OUT3", Request, 2, 1, 2)
        Doc("OUT4", Request, 2, 4, 1)
        Dim query = Mode(4) & "&RequestDocumentTypeID=" & Request
        Dim html = GetPage(query)
        Assert.Contains("<span id=""lb1"">Get source document</span>", html)
        Assert.Equal({"All", "Approved", "In progress"}, Options(html, "ddlDocumentStatus"))
        Assert.Equal({"IN1"}, Listed(html))
        ' Status -1, the "All" entry, adds IN2. OUT1 (status 1) and OUT4 (from inventory 4) are
        ' still left out.
        Dim all = Body(PostBack(query, html, "__EVENTTARGET", "btnSearchDocument", "ddlDocumentStatus", "-1"))
        Assert.Equal({"IN1", "IN2"}, Listed(all))
        Assert.Contains("RequestDocumentTypeID=" & Request, Net.WebUtility.HtmlDecode(Results(all)))
        ' After posting the role's Select All value in ddlInv, OUT3 is the only expected match,
        ' and it goes to inventory 2.
        Assert.Equal({"OUT3"}, Listed(Body(PostBack(query, html, "__EVENTTARGET", "btnSearchDocument", "ddlInv", SelectAll))))
    End Sub

    <Fact>
    Public Sub Action6ListsTheBatchesOfTheInventory()
        Reset()
        ' IN1 is the only batch that is type T, status 1 and inventory 1 with today's date. OUT3,
        ' 40 days back, always falls before the 1st of the month, which is the default start.
        Batch(50, "IN1", T, 1, 1)
        Batch(51, "IN2", T, 99, 1)
        Batch(52, "OUT1", T, 1, 2)
        Batch(53, "OUT2", 9, 1, 1)
        Batch(54, "OUT3", T, 1, 1, days:=-40)
        Dim html = GetPage(Mode(6))
        Assert.Contains("<tr id=""trPMD"" style=""display:none;"">", html)
        Assert.Equal({"IN1"}, Listed(html))
        ' With all statuses, IN2 (status 99) joins the list, and its link names batch 51 with shop
        ' 1.
        Dim all = Body(PostBack(Mode(6), html, "__EVENTTARGET", "btnSearchDocument", "ddlDocumentStatus", "-1"))
        Assert.Equal({"IN1", "IN2"}, Listed(all))
        Assert.Contains("TransferDocument.aspx?Action=2&", Net.WebUtility.HtmlDecode(Results(all)))
        Assert.Contains("&DocumentID=51&DocumentShopID=1&", Net.WebUtility.HtmlDecode(Results(all)))
    End Sub

    <Fact>
    Public Sub Action7ListsTransfersWithoutAReceiveDocument()
        Reset()
        Doc("IN1", Request, 2, 2, 1)
        Dim cancelled = Doc("IN2", Request, 3, 3, 1)
        ' RO1 refers to IN2 but has status 99, and IN2 is still listed. RO2 (status 1) takes OUT1
        ' off the list.
        Doc("RO1", Receive, 99, 1, 3, refID:=cancelled)
        Dim received = Doc("OUT1", Request, 2, 2, 1)
        Doc("RO2", Receive, 1, 1, 2, refID:=received)
        Doc("OUT2", Request, 1, 2, 1)
        Doc("OUT3", Request, 2, 1, 2)
        Doc("OUT4", T, 2, 2, 1)
        Dim html = GetPage(Mode(7) & "&TranferDocumentTypeID=" & Request)
        Assert.Contains("<span id=""lb1"">Create receive document</span>", html)
        Assert.Equal({"IN1", "IN2"}, Listed(html))
        Assert.Equal({"OUT3"}, Listed(Body(PostBack(Mode(7) & "&TranferDocumentTypeID=" & Request, html, "__EVENTTARGET", "btnSearchDocument", "ddlInv", SelectAll))))
    End Sub

    <Fact>
    Public Sub Action8ListsReceiveDocumentsWithTheirTransfer()
        Reset()
        Dim transfer = Doc("TRX9", T, 2, 2, 1)
        ' Only IN1 has status 1, comes from inventory 1 and refers to the transfer. OUT1 comes
        ' from 2, OUT2 has no reference and OUT3 has status 2.
        Doc("IN1", Receive, 1, 1, 2, refID:=transfer)
        Doc("OUT1", Receive, 1, 2, 1, refID:=transfer)
        Doc("OUT2", Receive, 1, 1, 2)
        Doc("OUT3", Receive, 2, 1, 2, refID:=transfer)
        Dim html = GetPage(Mode(8).Replace("documentTypeID=1002", "documentTypeID=" & Receive))
        Assert.Contains("<tr id=""trPMD"" style=""display:none;"">", html)
        Assert.Equal({"IN1"}, Listed(html))
        Assert.Contains(">Delivery note</th>", html)
        ' Listed only matches IN, OUT, HQ and LOC numbers, so the referenced transfer's number is
        ' checked in the raw html.
        Assert.Contains("<td>TRX9</td>", html)
    End Sub

    <Fact>
    Public Sub Action9ListsStockCountAndRequestDocuments()
        Reset()
        ' Type 1 documents are listed here, not type T. OUT1 is type T, OUT2 goes to inventory 4
        ' and OUT3 has status 2, so IN1 is the only one left.
        Doc("IN1", 1, 1, 1, 2, delivery:=True)
        Doc("OUT1", T, 1, 1, 2)
        Doc("OUT2", 1, 1, 1, 4)
        Doc("OUT3", 1, 2, 1, 3)
        Assert.Equal({"IN1"}, Listed(GetPage(Mode(9))))
    End Sub
End Class
