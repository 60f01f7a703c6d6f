Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    Public Class ListItem_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    Public Class Documents
        Public Enum ActionForm As Integer
            LoadForCreateDocument = 4
        End Enum

        ' Status values and their names in Thai (langID 1) and English; for creating a document from another, only those it may be made from.
        Public Shared Function Status(ByVal langID As Integer, Optional ByVal action As ActionForm = 0) As List(Of ListItem_Data)
            Dim names As New Dictionary(Of Integer, String())
            names.Add(-1, {"ทั้งหมด", "All"})
            If action <> ActionForm.LoadForCreateDocument Then names.Add(1, {"กำลังทำงาน", "Working"})
            names.Add(2, {"อนุมัติ", "Approved"})
            names.Add(3, {"กำลังดำเนินการ", "In progress"})
            If action <> ActionForm.LoadForCreateDocument Then
                names.Add(4, {"เสร็จสิ้น", "Finished"})
                names.Add(99, {"ยกเลิก", "Cancelled"})
            End If
            Return names.Select(Function(n) New ListItem_Data With {.Value = n.Key, .Text = n.Value(If(langID = 1, 0, 1))}).ToList()
        End Function

        ' The value of a program property: 1 when requests go online to the head office.
        Public Shared Function CheckRequestOnlineMode(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal propertyID As Integer) As Integer
            Dim table = objDB.List("SELECT PropertyValue FROM programproperty WHERE PropertyID = @id", objCnn, "@id", propertyID)
            If table.Rows.Count = 0 Then Return 0
            Return CInt(table.Rows(0)("PropertyValue"))
        End Function
    End Class
End Namespace
