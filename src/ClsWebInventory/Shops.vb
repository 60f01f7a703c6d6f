Imports System.Data
Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' Holds one inventory. ToShops fills ProductLevelID from the InventoryID column and
    ''' ProductLevelName from the InventoryName column, so these property names do not match the
    ''' columns they carry.
    ''' </summary>
    Public Class Shop_Data
        Public Property ProductLevelID As Integer
        Public Property ProductLevelName As String
    End Class

    ''' <summary>
    ''' Holds one ipconnection row for a connection type: a server address and a database name, the
    ''' two values that CDBUtil.EstablishConnection(server, dbName) takes.
    ''' </summary>
    Public Class IPConnection_Data
        Public Property IPConnection As String
        Public Property DatabaseName As String
    End Class

    ''' <summary>
    ''' Holds one entry of the DropDownListDate lists: the text shown and the year, month or day
    ''' number as Value.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Property Text As String
        Public Property Value As Integer
    End Class

    Public Class Shops
        ' The inventories assigned to the staff role, for any document type.
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef shopList As List(Of Shop_Data), ByRef msg As String) As Boolean
            Try
                ' DISTINCT keeps each inventory once even when staffroleinventory lists it for the
                ' same role several times, for example once per DocumentTypeID, as
                ' GetToInventoryView's join on that column shows.
                shopList = ToShops(objDB.List("SELECT DISTINCT i.InventoryID, i.InventoryName FROM inventory i JOIN staffroleinventory s ON s.InventoryID = i.InventoryID" &
                                              " WHERE s.StaffRoleID = @role ORDER BY i.InventoryID", objCnn, "@role", staffRoleID))
                Return True
            Catch ex As Exception
                ' When the query throws, shopList keeps whatever it held before and only msg tells
                ' why, so callers must check the Boolean before using the list.
                msg = ex.Message
                Return False
            End Try
        End Function

        ' The staff's own inventory and those assigned to the staff role.
        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' The staff's own inventory is returned even when the role has no inventory assigned.
            ' An ID that is both invID and assigned to the role comes back once, because the OR
            ' filters a single inventory table rather than joining it.
            Return ToShops(objDB.List("SELECT InventoryID, InventoryName FROM inventory WHERE InventoryID = @inv" &
                                      " OR InventoryID IN (SELECT InventoryID FROM staffroleinventory WHERE StaffRoleID = @role) ORDER BY InventoryID",
                                      objCnn, "@inv", invID, "@role", staffRoleID))
        End Function

        ' The inventories reachable from fromInvID (one ID or a comma list) by the document types the staff role has there.
        Public Shared Function GetToInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal fromInvID As String, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' FIND_IN_SET matches v.InventoryID against each item of the comma list, so "1,3"
            ' keeps view rows from inventory 1 or 3; items must not hold spaces. The
            ' staffroleinventory join keeps only view rows whose document type the role holds at
            ' that source inventory.
            Return ToShops(objDB.List("SELECT DISTINCT i.InventoryID, i.InventoryName FROM inventoryview v JOIN inventory i ON i.InventoryID = v.ToInventoryID" &
                                      " JOIN staffroleinventory s ON s.InventoryID = v.InventoryID AND s.DocumentTypeID = v.DocumentTypeID" &
                                      " WHERE FIND_IN_SET(v.InventoryID, @from) AND s.StaffRoleID = @role ORDER BY i.InventoryID",
                                      objCnn, "@from", fromInvID, "@role", staffRoleID))
        End Function

        ''' <summary>
        ''' Returns every ipconnection row of the type. An empty list can mean no rows or a failure,
        ''' and only a set msg tells them apart.
        ''' </summary>
        Public Shared Function GetIPConnection(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal connectionTypeID As Integer, ByRef msg As String) As List(Of IPConnection_Data)
            Dim result As New List(Of IPConnection_Data)
            Try
                ' If an exception is raised partway through, the rows added before it stay in the
                ' returned list.
                For Each row As DataRow In objDB.List("SELECT IPConnection, DatabaseName FROM ipconnection WHERE ConnectionTypeID = @type", objCnn, "@type", connectionTypeID).Rows
                    result.Add(New IPConnection_Data With {.IPConnection = CStr(row("IPConnection")), .DatabaseName = CStr(row("DatabaseName"))})
                Next
            Catch ex As Exception
                msg = ex.Message
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Rows are added in table order, so the ORDER BY of each calling query decides the list
        ''' order.
        ''' </summary>
        Private Shared Function ToShops(ByVal table As DataTable) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            For Each row As DataRow In table.Rows
                result.Add(New Shop_Data With {.ProductLevelID = CInt(row("InventoryID")), .ProductLevelName = CStr(row("InventoryName"))})
            Next
            Return result
        End Function

        Public Class DropDownListDate
            ' yearCount years, the last of them next year, as an end date may fall there.
            Public Shared Function Year(ByVal langID As Integer, ByVal yearCount As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' If the current year is Y, yearCount 3 gives Y-1, Y and Y+1. yearCount 1 gives
                ' only Y+1, and 0 or less gives an empty list because the start passes the end.
                For y As Integer = Now.Year + 2 - yearCount To Now.Year + 1
                    result.Add(New DropDownListDate_Data With {.Text = CStr(y), .Value = y})
                Next
                Return result
            End Function

            ' Thai month names are written out: Mono's th-TH culture has none.
            Private Shared ReadOnly ThaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' langID 1 takes the Thai array at index m-1, and any other langID takes the
                ' invariant culture's English name. Value runs from 1 to 12 either way.
                For m As Integer = 1 To 12
                    result.Add(New DropDownListDate_Data With {.Text = If(langID = 1, ThaiMonths(m - 1), CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m)), .Value = m})
                Next
                Return result
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                ' The list does not depend on any month, so day 31 is offered for every month.
                For d As Integer = 1 To 31
                    result.Add(New DropDownListDate_Data With {.Text = CStr(d), .Value = d})
                Next
                Return result
            End Function
        End Class
    End Class
End Namespace
