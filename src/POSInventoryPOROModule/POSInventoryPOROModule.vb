Imports System.Data
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    ' Lists, searches and batches of the inventory documents. An inventory argument held in a String may be
    ' one ID or a comma list of them. Dates are compared by day, both ends included.
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' The text ends in "AND " so each search can append its condition directly. The inner
        ''' joins to f and t drop any document whose source or target inventory row is missing.
        ''' DATE() removes the time, so a document at 17:30 on the end day still falls inside the
        ''' range.
        ''' </summary>
        Private Const DocumentQuery As String =
            "SELECT d.DocumentID, d.ShopID, d.DocumentNumber, d.DocumentDate, d.DocumentStatus, d.InventoryID, d.ToInventoryID, d.DocumentNote," &
            " f.InventoryName AS FromName, t.InventoryName AS ToName, r.DocumentNumber AS RefNumber" &
            " FROM document d JOIN inventory f ON f.InventoryID = d.InventoryID JOIN inventory t ON t.InventoryID = d.ToInventoryID" &
            " LEFT JOIN document r ON r.DocumentID = d.RefDocumentID AND r.ShopID = d.RefDocumentShopID" &
            " WHERE d.DocumentTypeID = @type AND DATE(d.DocumentDate) BETWEEN @start AND @end AND "
        ' "delivery" alone keeps the documents with delivery; with "no delivery" too, or without "delivery", all of them.
        Private Const DeliveryRule As String = " AND (@delivery = 0 OR @noDelivery = 1 OR d.IsDelivery = 1)"
        ' Statuses from which a document may still be made from another.
        Private Const OpenStatus As String = " AND d.DocumentStatus IN (2, 3)"

        ''' <summary>
        ''' Both the helper and the connection belong to the caller. No member here opens or closes
        ''' the connection, and every query runs on whatever database it points to.
        ''' </summary>
        Private ReadOnly objDB As CDBUtil
        Private ReadOnly objCnn As MySqlConnection

        ' The staff, inventory and language of the caller: none of the members here depends on them.
        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        ' The inventories of the staff role for the document type.
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByVal list As List(Of ListInventory_Data), Optional ByRef resultText As String = "") As Boolean
            ' FillInventories empties the list first, so its contents are replaced rather than
            ' added to.
            Return FillInventories("SELECT i.InventoryID, i.InventoryName FROM staffroleinventory s JOIN inventory i ON i.InventoryID = s.InventoryID" &
                                   " WHERE s.StaffRoleID = @role AND s.DocumentTypeID = @type ORDER BY i.InventoryID",
                                   list, resultText, "@role", staffRoleID, "@type", documentTypeID)
        End Function

        ' The inventories that documents of the type go to from the selected ones.
        Public Function ListInventoryViewForSelectInventory(ByVal selInvID As String, ByVal documentTypeID As Integer, ByVal list As List(Of ListInventory_Data), Optional ByRef resultText As String = "") As Boolean
            ' selInvID is a comma list, for example "1,2". DISTINCT is needed because several
            ' selected sources can lead to the same target. Unlike Shops.GetToInventoryView, no
            ' staff role filter is applied here.
            Return FillInventories("SELECT DISTINCT i.InventoryID, i.InventoryName FROM inventoryview v JOIN inventory i ON i.InventoryID = v.ToInventoryID" &
                                   " WHERE FIND_IN_SET(v.InventoryID, @inv) AND v.DocumentTypeID = @type ORDER BY i.InventoryID",
                                   list, resultText, "@inv", selInvID, "@type", documentTypeID)
        End Function

        ''' <summary>
        ''' The name and value pairs pass straight to CDBUtil.List. resultText is set only on
        ''' failure and is left as passed in on success. After a failure the list may hold the rows
        ''' read before the error.
        ''' </summary>
        Private Function FillInventories(ByVal sql As String, ByVal list As List(Of ListInventory_Data), ByRef resultText As String, ByVal ParamArray nameValues() As Object) As Boolean
            list.Clear()
            Try
                For Each row As DataRow In objDB.List(sql, objCnn, nameValues).Rows
                    list.Add(New ListInventory_Data With {.InventoryID = CInt(row("InventoryID")), .InventoryName = CStr(row("InventoryName"))})
                Next
                Return True
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
        End Function

        ' Documents from fromInvID to one of toInvID, in the status (-1: all).
        Public Function SearchTransferOrRequestDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal fromInvID As String, ByVal toInvID As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            ' Example: docStatus 2, fromInvID "1,2" and toInvID "3" return documents of the type
            ' in status 2 going from inventory 1 or 2 to inventory 3. With delivery False,
            ' DeliveryRule keeps all of them. With delivery True and includeNoDelivery False, it
            ' keeps only rows where IsDelivery = 1.
            Return SearchDocuments("(@status = -1 OR d.DocumentStatus = @status) AND FIND_IN_SET(d.InventoryID, @from) AND FIND_IN_SET(d.ToInventoryID, @to)" & DeliveryRule,
                                   documentTypeID, startDate, endDate, "@status", docStatus, "@from", fromInvID, "@to", toInvID, "@delivery", delivery, "@noDelivery", includeNoDelivery)
        End Function

        ' Stock-count and request documents, by the rules of the default search.
        Public Function StockCountAndRequest_SearchDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal fromInvID As String, ByVal toInvID As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            ' Forwards every argument unchanged, so any change to SearchTransferOrRequestDocument
            ' changes this search too.
            Return SearchTransferOrRequestDocument(documentTypeID, docStatus, startDate, endDate, fromInvID, toInvID, delivery, includeNoDelivery)
        End Function

        ' Requests raised by one of fromInvID towards one of toInvID, in one of the statuses (comma lists).
        Public Function SearchRequestDocumentToCreateNewTransferDocument(ByVal documentTypeID As Integer, ByVal docStatus As String, ByVal startDate As Date, ByVal endDate As Date, ByVal fromInvID As String, ByVal toInvID As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            ' docStatus is a comma list such as "2,3". Unlike the default search, -1 has no
            ' special meaning here; it only matches a status stored as -1.
            Return SearchDocuments("FIND_IN_SET(d.DocumentStatus, @status) AND FIND_IN_SET(d.InventoryID, @from) AND FIND_IN_SET(d.ToInventoryID, @to)" & DeliveryRule,
                                   documentTypeID, startDate, endDate, "@status", docStatus, "@from", fromInvID, "@to", toInvID, "@delivery", delivery, "@noDelivery", includeNoDelivery)
        End Function

        ' Transfers from one of fromInvID to one of toInvID that no receive document (but a cancelled one) was made from.
        Public Function SearchTransferDocumentToCreateNewRODocument(ByVal documentTypeID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal fromInvID As String, ByVal toInvID As String) As List(Of SearchDocumentResult_Data)
            ' OpenStatus limits the results to statuses 2 and 3. The subquery counts any document
            ' of any type that references this one through RefDocumentID and RefDocumentShopID,
            ' unless its status is 99. So once the only such document is cancelled, the transfer
            ' is listed again.
            Return SearchDocuments("FIND_IN_SET(d.InventoryID, @from) AND FIND_IN_SET(d.ToInventoryID, @to)" & OpenStatus &
                                   " AND NOT EXISTS (SELECT 1 FROM document o WHERE o.RefDocumentID = d.DocumentID AND o.RefDocumentShopID = d.ShopID AND o.DocumentStatus <> 99)",
                                   documentTypeID, startDate, endDate, "@from", fromInvID, "@to", toInvID)
        End Function

        ' Receive documents at invID made from a transfer, in the status (-1: all).
        Public Function SearchROFromTransferDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal invID As String) As List(Of SearchDocumentResult_Data)
            ' r.DocumentID IS NOT NULL keeps only documents for which the LEFT JOIN found the
            ' referenced document, so a reference to a missing row is excluded as well. Only the
            ' source inventory is matched against invID.
            Return SearchDocuments("(@status = -1 OR d.DocumentStatus = @status) AND FIND_IN_SET(d.InventoryID, @inv) AND r.DocumentID IS NOT NULL",
                                   documentTypeID, startDate, endDate, "@status", docStatus, "@inv", invID)
        End Function

        ' Requests to one of toInvID (one ID or a comma list) that may go into a batch and that no batch holds yet.
        Public Function Batch_SearchRequestDocumentForAddToBatch(ByVal documentTypeID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal toInvID As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentResult_Data)
            ' The subquery matches DocumentID and DocumentShopID in any batch, so a request held
            ' by another batch is also left out. The BatchTests checks rely on this when OUT1,
            ' already in batch 51, is not offered for batch 50.
            Return SearchDocuments("FIND_IN_SET(d.ToInventoryID, @to)" & OpenStatus & DeliveryRule &
                                   " AND NOT EXISTS (SELECT 1 FROM documentbatchdetail b WHERE b.DocumentID = d.DocumentID AND b.DocumentShopID = d.ShopID)",
                                   documentTypeID, startDate, endDate, "@to", toInvID, "@delivery", delivery, "@noDelivery", includeNoDelivery)
        End Function

        ''' <summary>
        ''' Every search shares this mapping. A NULL RefNumber becomes an empty string; the other
        ''' columns are cast directly.
        ''' </summary>
        Private Function SearchDocuments(ByVal condition As String, ByVal documentTypeID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal ParamArray nameValues() As Object) As List(Of SearchDocumentResult_Data)
            ' @type, @start and @end always come first, followed by the caller's pairs. .Date
            ' drops the time, so an endDate at 23:59 becomes that day and BETWEEN includes it.
            Dim args As New List(Of Object) From {"@type", documentTypeID, "@start", startDate.Date, "@end", endDate.Date}
            args.AddRange(nameValues)
            Dim result As New List(Of SearchDocumentResult_Data)
            ' Ordering by DocumentID after DocumentDate keeps documents with the same date and
            ' time in a fixed order between calls.
            For Each row As DataRow In objDB.List(DocumentQuery & condition & " ORDER BY d.DocumentDate, d.DocumentID", objCnn, args.ToArray()).Rows
                result.Add(New SearchDocumentResult_Data With {
                    .DocumentID = CInt(row("DocumentID")), .DocumentShopID = CInt(row("ShopID")), .DocumentNumber = CStr(row("DocumentNumber")),
                    .DocumentRefNumber = If(IsDBNull(row("RefNumber")), "", CStr(row("RefNumber"))), .DocumentDate = CDate(row("DocumentDate")),
                    .DocumentStatus = CInt(row("DocumentStatus")), .DocumentInventoryID = CInt(row("InventoryID")), .DocumentInvetoryName = CStr(row("FromName")),
                    .DocumentToInventoryID = CInt(row("ToInventoryID")), .DocumentToInventoryName = CStr(row("ToName")), .DocumentNote = CStr(row("DocumentNote"))})
            Next
            Return result
        End Function

        ' Batches of the type at invID in one of the statuses (a comma list).
        Public Function Batch_SearchRequestBatch(ByVal documentTypeID As Integer, ByVal docStatus As String, ByVal startDate As Date, ByVal endDate As Date, ByVal invID As String, ByVal delivery As Boolean, ByVal includeNoDelivery As Boolean) As List(Of SearchDocumentBatchResult_Data)
            Dim result As New List(Of SearchDocumentBatchResult_Data)
            ' Status and inventory are both comma lists matched with FIND_IN_SET, with no -1
            ' shortcut. BatchDate is compared without DATE(), against day values.
            For Each row As DataRow In objDB.List("SELECT BatchID, ShopID, InventoryID, BatchNumber, BatchDate, BatchStatus, BatchNote FROM documentbatch" &
                                                  " WHERE DocumentTypeID = @type AND FIND_IN_SET(BatchStatus, @status) AND FIND_IN_SET(InventoryID, @inv)" &
                                                  " AND BatchDate BETWEEN @start AND @end ORDER BY BatchDate, BatchID",
                                                  objCnn, "@type", documentTypeID, "@status", docStatus, "@inv", invID, "@start", startDate.Date, "@end", endDate.Date).Rows
                result.Add(New SearchDocumentBatchResult_Data With {
                    .DocumentBatchID = CInt(row("BatchID")), .DocumentShopID = CInt(row("ShopID")), .DocumentRefShopID = CInt(row("InventoryID")),
                    .BatchNumber = CStr(row("BatchNumber")), .BatchDate = CDate(row("BatchDate")), .BatchStatus = CInt(row("BatchStatus")), .BatchNote = CStr(row("BatchNote"))})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Fills batchData in place only when the batch exists. On a miss, batchData is left
        ''' untouched and resultText receives a message such as "Batch 99-1 does not exist.", which
        ''' AddToAnUnknownBatchShowsWhy expects word for word.
        ''' </summary>
        Public Function RequestPrepareBatch_LoadDocumentBatchDetail(ByVal batchID As Integer, ByVal shopID As Integer, ByVal oldBatchID As Integer, ByVal oldShopID As Integer, ByVal batchData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            Dim table = objDB.List("SELECT BatchNumber, BatchStatus FROM documentbatch WHERE BatchID = @id AND ShopID = @shop", objCnn, "@id", batchID, "@shop", shopID)
            If table.Rows.Count = 0 Then
                resultText = "Batch " & batchID & "-" & shopID & " does not exist."
                Return False
            End If
            batchData.DocumentBatchID = batchID
            batchData.DocumentShopID = shopID
            batchData.BatchNumber = CStr(table.Rows(0)("BatchNumber"))
            batchData.BatchStatus = CInt(table.Rows(0)("BatchStatus"))
            Return True
        End Function

        ' A document goes into one batch only.
        Public Function RequestPrepareBatch_AddDocumentDataInToBatch(ByVal docID As Integer, ByVal docShopID As Integer, ByVal batchData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            ' INSERT ... SELECT FROM DUAL WHERE NOT EXISTS inserts zero or one row in a single
            ' statement. Execute returns the affected row count, so 0 means some batch already
            ' holds the document.
            Dim added = objDB.Execute("INSERT INTO documentbatchdetail (BatchID, BatchShopID, DocumentID, DocumentShopID) SELECT @batch, @batchShop, @doc, @docShop" &
                                      " FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM documentbatchdetail WHERE DocumentID = @doc AND DocumentShopID = @docShop)",
                                      objCnn, "@batch", batchData.DocumentBatchID, "@batchShop", batchData.DocumentShopID, "@doc", docID, "@docShop", docShopID)
            ' In ADocumentGoesIntoOneBatchOnly, the first add into batch 50 affects one row. The
            ' add into batch 51 affects none, so it returns False and sets this message.
            If added = 0 Then
                resultText = "Document " & docID & "-" & docShopID & " is already in a batch."
                Return False
            End If
            Return True
        End Function

        ' Loads the header of the document docID/shopID.
        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal loadFromOldDocument As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByVal data As Document_Data, ByRef resultText As String) As Boolean
            ' Fills data in place from the first row found for docID and shopID. On a miss, data
            ' is left untouched and only resultText is set.
            Dim table = objDB.List("SELECT DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, InventoryID, ToInventoryID, DocumentNote FROM document" &
                                   " WHERE DocumentID = @id AND ShopID = @shop", objCnn, "@id", docID, "@shop", shopID)
            If table.Rows.Count = 0 Then
                resultText = "Document " & docID & "-" & shopID & " does not exist."
                Return False
            End If
            Dim row As DataRow = table.Rows(0)
            data.DocumentID = docID
            data.DocumentShopID = shopID
            data.DocumentTypeID = CInt(row("DocumentTypeID"))
            data.DocumentNumber = CStr(row("DocumentNumber"))
            data.DocumentDate = CDate(row("DocumentDate"))
            data.DocumentStatus = CInt(row("DocumentStatus"))
            data.InventoryID = CInt(row("InventoryID"))
            data.ToInventoryID = CInt(row("ToInventoryID"))
            data.DocumentNote = CStr(row("DocumentNote"))
            Return True
        End Function
    End Class
End Namespace
