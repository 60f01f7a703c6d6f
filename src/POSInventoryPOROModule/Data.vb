Namespace POSInventoryPOROModule
    ''' <summary>
    ''' Filled by FillInventories, one entry per inventory row, in the order of the query.
    ''' </summary>
    Public Class ListInventory_Data
        Public Property InventoryID As Integer
        Public Property InventoryName As String
    End Class

    ''' <summary>
    ''' A document is keyed by DocumentID together with DocumentShopID. LoadDocumentDetail fills an
    ''' instance in place, with InventoryID as the source inventory and ToInventoryID as the target.
    ''' </summary>
    Public Class Document_Data
        Public Property DocumentID As Integer
        Public Property DocumentShopID As Integer
        Public Property DocumentTypeID As Integer
        Public Property DocumentNumber As String
        Public Property DocumentDate As Date
        Public Property DocumentStatus As Integer
        Public Property InventoryID As Integer
        Public Property ToInventoryID As Integer
        Public Property DocumentNote As String
    End Class

    ''' <summary>
    ''' Filled by RequestPrepareBatch_LoadDocumentBatchDetail.
    ''' RequestPrepareBatch_AddDocumentDataInToBatch writes DocumentBatchID and DocumentShopID as
    ''' BatchID and BatchShopID.
    ''' </summary>
    Public Class RequestAndPrepareBatch_Data
        Public Property DocumentBatchID As Integer
        Public Property DocumentShopID As Integer
        Public Property BatchNumber As String
        Public Property BatchStatus As Integer
    End Class

    ''' <summary>
    ''' Holds one row of SearchDocuments. DocumentRefNumber is empty when the LEFT JOIN finds no
    ''' referenced document.
    ''' </summary>
    Public Class SearchDocumentResult_Data
        Public Property DocumentID As Integer
        Public Property DocumentShopID As Integer
        Public Property DocumentNumber As String
        Public Property DocumentRefNumber As String
        Public Property DocumentDate As Date
        Public Property DocumentStatus As Integer
        Public Property DocumentInventoryID As Integer
        Public Property DocumentInvetoryName As String
        Public Property DocumentToInventoryID As Integer
        Public Property DocumentToInventoryName As String
        Public Property DocumentNote As String
    End Class

    ''' <summary>
    ''' Batch_SearchRequestBatch stores the batch's InventoryID column in DocumentRefShopID.
    ''' </summary>
    Public Class SearchDocumentBatchResult_Data
        Public Property DocumentBatchID As Integer
        Public Property DocumentShopID As Integer
        Public Property DocumentRefShopID As Integer
        Public Property BatchNumber As String
        Public Property BatchDate As Date
        Public Property BatchStatus As Integer
        Public Property BatchNote As String
    End Class
End Namespace
