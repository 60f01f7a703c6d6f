Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports ClsWebInventory
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports System.Text
Imports System.Globalization
Imports System.Web.UI.WebControls

Partial Class Inventory_SearchTranferOrRequestDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Connection pair for the local database. Page_Load replaces the blank connection with the one
    ''' returned by EstablishConnection before anything else runs, and Page_Unload closes it at the
    ''' end of every request.
    ''' </summary>
    Dim objDB As CDBUtil = New CDBUtil
    Dim objCnn As MySqlConnection = New MySqlConnection

    ''' <summary>
    ''' Second connection pair, used only when the page serves a RequestDocument form at head office
    ''' (requestFormID "RequestDocument" and headHQOrBranch 1) and both a server and a database name
    ''' were found. In every other request objCnnHQ stays the unopened instance created here, and
    ''' Page_Unload still closes it.
    ''' </summary>
    Dim objDBHQ As CDBUtil = New CDBUtil
    Dim objCnnHQ As MySqlConnection = New MySqlConnection

    ''' <summary>
    ''' Target of the head-office connection. Page_Load takes it either from the first IP connection
    ''' record or from the DBName and DBServer app settings, depending on the online-mode check.
    ''' </summary>
    Dim IPServer As String = ""
    Dim DBName As String = ""

    ''' <summary>
    ''' Both document holders are recreated on every Page_Load. docBatchData is filled by the
    ''' four-argument LoadNewDocument and then handed to AddRequestDocumentToBatch, so those two
    ''' must be called in that order.
    ''' </summary>
    Dim docData As POSInventoryPOROModule.Document_Data
    Dim docBatchData As POSInventoryPOROModule.RequestAndPrepareBatch_Data
    ''' <summary>
    ''' Inventory module that runs every search and batch call on this page. Page_Load builds it
    ''' over either the head-office or the local connection, so every call through it goes to
    ''' whichever database was picked there.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Reused for the three ListLangInfo lookups in SetLanguage. Each lookup replaces the list, so
    ''' an index into it only has meaning for the group loaded just before.
    ''' </summary>
    Dim ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These defaults hold only when the matching query value is missing. Page_Load overwrites
    ''' InvId from InvenID, and overwrites langID, staffID and staffRoleID from their own keys when
    ''' those are present.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim documentID As Integer = 0
    Dim documentShopID As Integer = 0
    ''' <summary>
    ''' Declared as String, so the initial 0 becomes the text "0". Page_Load then takes it straight
    ''' from the requestFormID query value, and it is used, with ".aspx" added, as the page name for
    ''' every link and redirect back to the calling form.
    ''' </summary>
    Dim requestFormID As String = 0
    Dim documentTypeID As Integer = 0
    Dim RequestDocumentTypeID As Integer = 0
    Dim TranferDocumentTypeID As Integer = 0
    ''' <summary>
    ''' 1 selects the head-office path: a separate database for RequestDocument, with the source
    ''' list seeded from selInvID. 0 selects the branch path.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Shared query suffix starting with "&amp;". It is appended to every outgoing URL so the
    ''' target page receives the same language, staff, role, site and document-type context this
    ''' page was opened with.
    ''' </summary>
    Dim pms_url As String = ""
    ''' <summary>
    ''' Grid column header texts. SetLanguage fills them and the ShowReport overloads read them, so
    ''' SetLanguage has to run before any search; Page_Load keeps that order.
    ''' </summary>
    Dim lh1 As String = ""
    Dim lh2 As String = ""
    Dim lh3 As String = ""
    Dim lh4 As String = ""
    Dim lh5 As String = ""
    Dim lh6 As String = ""
    Dim lh7 As String = ""
    ''' <summary>
    ''' Values compared with the Action query value; a text such as "5" is converted to a number for
    ''' the comparison. Values 1 to 3 are also written into links back to the calling form, while 4
    ''' to 10 choose which search SearchDocument runs and how the grid looks.
    ''' </summary>
    Enum ActionForm As Integer
        LoadOldDocument = 1

        LoadNewDocument = 2
        LoadNewUpdateDocument = 3

        LoadForCreateDocument = 4
        SearchRequestForAddtoBatch = 5
        SearchRequestBatch = 6
        SearchTranferDocumentForCreateDocument = 7
        SearchRecieveFromTranferDocument = 8
        SearchStockCountAndRequestDocument = 9
        SearchBatchNumberForPrint = 10
    End Enum

    ''' <summary>
    ''' Chooses which status list ShowDocumentStatus and ShowStatusName read: either the list
    ''' Documents.Status returns for LoadForCreateDocument, or its default list.
    ''' </summary>
    Enum ActionSearchForm As Integer
        SearchDocumentForCreateROPO = 1
        SearchDocumentNormal = 2
    End Enum

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' The local connection has to exist first, because the shop, language, inventory and
        ' module calls that follow all use objDB and objCnn.
        objCnn = objDB.EstablishConnection
        If Request.QueryString("headHQOrBranch") IsNot Nothing Then
            headHQOrBranch = CInt(Request.QueryString("headHQOrBranch"))
        End If
        ' ASP.NET matches query-string keys without regard to case, so this value and the later
        ' RequestFormID check read the same key. A missing key leaves requestFormID as Nothing.
        requestFormID = Request.QueryString("requestFormID")
        If Request.QueryString("LangID") IsNot Nothing Then
            langID = CInt(Request.QueryString("LangID"))
        End If
        If Request.QueryString("StaffID") IsNot Nothing Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If Request.QueryString("StaffRoleID") IsNot Nothing Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If

        ' IsNumeric guards these three values, so a missing or non-numeric value leaves the field
        ' at 0 instead of raising a cast error.
        If IsNumeric(Request.QueryString("documentTypeID")) Then
            documentTypeID = CInt(Request.QueryString("documentTypeID"))
        End If
        If IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
            RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
        End If
        If IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then
            TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID"))
        End If
        ' Only InvenID is URL-encoded, through QueryUrlValue; the other parts are integers already
        ' parsed above. Example: LangID 1, StaffID 5, role 3, head office 0, type 1002, transfer
        ' type 0 and InvenID 7 give
        ' "&LangID=1&StaffID=5&StaffRoleID=3&headHQOrBranch=0&DocumentTypeID=1002&TranferDocumentTypeID=0&InvenID=7".
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & "&DocumentTypeID=" & documentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & QueryUrlValue("InvenID")
        ' RequestDocumentTypeID is passed on only when it is positive, so target forms never
        ' receive a zero for it.
        If RequestDocumentTypeID > 0 Then
            pms_url &= "&RequestDocumentTypeID=" & RequestDocumentTypeID
        End If

        Dim msg As String = ""
        'check staff assign inventory
        Dim shopList As New List(Of Shop_Data)
        Shops.InventoryDefault(objDB, objCnn, staffRoleID, shopList, msg)
        ' InvenID must be a numeric string here, since CInt of other text raises an
        ' InvalidCastException before the page renders.
        InvId = CInt(Request.QueryString("InvenID"))

        ' The batch-add and close buttons appear only for SearchRequestForAddtoBatch (5). The next
        ' block can turn the close button back on, so for Action 10 the print and close buttons
        ' show while the batch-add button stays hidden.
        If Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
            DoAddRequestDocumentToBatch.Visible = True
            DoCloseWindow.Visible = True
        Else
            DoAddRequestDocumentToBatch.Visible = False
            DoCloseWindow.Visible = False
        End If
        If Request.QueryString("action") = ActionForm.SearchBatchNumberForPrint Then
            DoPrintDocTransfer.Visible = True
            DoCloseWindow.Visible = True
        Else
            DoPrintDocTransfer.Visible = False
        End If
        docData = New Document_Data
        docBatchData = New RequestAndPrepareBatch_Data

        ' For the packing-management caller, the hidden field gets a quoted, JavaScript-escaped
        ' URL followed by window.close(). The URL targets the calling form with Action 2, repeats
        ' the current DocumentID and DocumentShopID as the Old values, and ends with pms_url. Any
        ' other caller gets an empty value.
        If Request.QueryString("RequestFormID") = "PackingManagement" Then
            'Must close parent window and redirect to load Prepare pack document
            hddCloseBrowser.Value = "'" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadNewDocument & "&DocumentID=" & QueryUrlValue("DocumentID") & "&DocumentShopID=" & QueryUrlValue("DocumentShopID") & "&OldDocumentID=" & QueryUrlValue("DocumentID") & "&OldDocumentShopID=" & QueryUrlValue("DocumentShopID") & pms_url) & "';window.close();"
        Else
            hddCloseBrowser.Value = ""
        End If


        ' Head-office request forms work against another database. When CheckRequestOnlineMode
        ' returns 1, the first IP connection record supplies the server and database; otherwise
        ' the app settings do.
        If requestFormID = "RequestDocument" And headHQOrBranch = 1 Then
            Dim dtInvBranches As New List(Of IPConnection_Data)
            Dim OnlineMode As Integer = 0
            dtInvBranches = Shops.GetIPConnection(objDB, objCnn, 1, msg)
            OnlineMode = ClsWebInventory.Documents.CheckRequestOnlineMode(objDB, objCnn, 17)
            If OnlineMode = 1 Then
                DBName = dtInvBranches(0).DatabaseName
                IPServer = dtInvBranches(0).IPConnection
            Else
                DBName = System.Configuration.ConfigurationSettings.AppSettings("DBName")
                IPServer = System.Configuration.ConfigurationSettings.AppSettings("DBServer")
            End If

            ' The head-office connection and module are created only when both names are
            ' non-empty. The branch path always builds the module on the local connection.
            If DBName <> "" And IPServer <> "" Then
                objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                Me.objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, InvId, langID)
            End If
        Else
            Me.objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
        End If


        ' et is the default end date for the search: two days ahead for document type 1002 and one
        ' day ahead otherwise. It is computed and used only on the first load. Month and year roll
        ' over as Date arithmetic gives them, so a one-day step from the 31st lands on the 1st of
        ' the next month.
        Dim et As Date
        If Not IsPostBack Then

            If documentTypeID = 1002 Then
                et = Now.AddDays(2)
            Else
                et = Now.AddDays(1)
            End If
        End If


        ' SetLanguage runs on every request and before any search, because ShowReport builds its
        ' headers from the lh fields it sets.
        SetLanguage()
        If Not IsPostBack Then
            ' Each list is filled just before its value is set, because setting SelectedValue to a
            ' value missing from the items makes ASP.NET raise an error. The start date becomes
            ' the 1st of the current month and the end date becomes et.
            ShowYear()
            Me.RdoDocs_DdlYear.SelectedValue = Now.Year
            ShowDueYear()
            Me.RdoDoce_DdlYear.SelectedValue = et.Year
            ShowMonth()
            Me.RdoDocs_DdlMonth.SelectedValue = Now.Month
            ShowDueMonth()
            Me.RdoDoce_DdlMonth.SelectedValue = et.Month
            ShowDay()
            Me.RdoDocs_DdlDay.SelectedValue = 1
            ShowDueDay()
            Me.RdoDoce_DdlDay.SelectedValue = et.Day


            ' On the branch path, actions 5, 6, 7 and 9 select the parsed InvId and call the
            ' Integer overload of ToShopInfo. Other actions use the raw InvenID text and the
            ' String overload. ShopInfo has already selected InvenID itself, so the selection here
            ' repeats it.
            If headHQOrBranch = 0 Then
                If Request.QueryString("Action") = ActionForm.SearchRequestBatch Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchStockCountAndRequestDocument Then
                    ShopInfo(0)
                    Me.ddlInv.SelectedValue = InvId
                    ToShopInfo(0, InvId)
                Else
                    ShopInfo(0)
                    Me.ddlInv.SelectedValue = Request.QueryString("InvenID")

                    ToShopInfo(0, Request.QueryString("InvenID"))
                End If
            Else
                ' On the head-office path, selInvID drives both the source list and the
                ' destination fill, and it must be numeric for CInt.
                ShopInfo(CInt(Request.QueryString("selInvID")))
                ToShopInfo(0, Request.QueryString("selInvID"))
            End If
            ' Actions 4, 5 and 7 show the status list for creating documents and preselect status
            ' 2. Every other action, or no action at all, shows the normal list with status 1
            ' preselected.
            If Request.QueryString("Action") IsNot Nothing Then
                If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                    ShowDocumentStatus(ActionSearchForm.SearchDocumentForCreateROPO)
                    Me.ddlDocumentStatus.SelectedValue = 2
                Else
                    ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
                    Me.ddlDocumentStatus.SelectedValue = 1
                End If
            Else
                ShowDocumentStatus(ActionSearchForm.SearchDocumentNormal)
                Me.ddlDocumentStatus.SelectedValue = 1
            End If


            ' The first search runs automatically on the first load, as long as every one of the
            ' six date selects holds a value above -1. Their text values are compared as numbers.
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                Dim start As Date = New Date(CInt(Me.RdoDocs_DdlYear.SelectedValue), CInt(Me.RdoDocs_DdlMonth.SelectedValue), CInt(Me.RdoDocs_DdlDay.SelectedValue))
                Dim endDate As Date = New Date(CInt(Me.RdoDoce_DdlYear.SelectedValue), CInt(Me.RdoDoce_DdlMonth.SelectedValue), CInt(Me.RdoDoce_DdlDay.SelectedValue))
                SearchDocument(documentTypeID, CInt(Me.ddlDocumentStatus.SelectedValue), Me.ddlInv.SelectedValue, Me.ddlToInv.SelectedValue, start, endDate)

            End If
        End If

        ' ddlDisplay is the page select that ShowReport writes into the grid footer, and its
        ' onchange submits the form. This block reruns the same search so ShowReport can read the
        ' posted page number. Because the select is posted with any submit, this also runs on
        ' button postbacks before their handlers, which may search again and replace responseText.
        If Request.Form("ddlDisplay") IsNot Nothing AndAlso IsNumeric(Request.Form("ddlDisplay")) Then
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                Dim start As Date = New Date(CInt(Me.RdoDocs_DdlYear.SelectedValue), CInt(Me.RdoDocs_DdlMonth.SelectedValue), CInt(Me.RdoDocs_DdlDay.SelectedValue))
                Dim endDate As Date = New Date(CInt(Me.RdoDoce_DdlYear.SelectedValue), CInt(Me.RdoDoce_DdlMonth.SelectedValue), CInt(Me.RdoDoce_DdlDay.SelectedValue))
                SearchDocument(documentTypeID, CInt(Me.ddlDocumentStatus.SelectedValue), Me.ddlInv.SelectedValue, Me.ddlToInv.SelectedValue, start, endDate)
            End If
        End If
    End Sub
#Region "Set Laugage"
    ''' <summary>
    ''' Reads translations from Resources\Language02.xml under the application folder in three
    ''' groups: buttons, filter labels and grid headers. It assigns them by position, so the entries
    ''' must stay in the order used here. Any failure, such as a group with fewer entries than an
    ''' index used, is swallowed by the empty Catch and leaves the remaining texts unset.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim lang As Integer = 0
            Dim frm As String = "Language02.xml", LstrPathTrans As String
            LstrPathTrans = Request.PhysicalApplicationPath
            LstrPathTrans = LstrPathTrans + "\Resources\"
            LstrPathTrans = LstrPathTrans + frm

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 1, -1, langID, LstrPathTrans)
            Me.btnBack.InnerText = ListLangData(0).Lang ' "ย้อนกลับ"
            Me.btnSearchDocument.InnerText = ListLangData(1).Lang
            Me.DoAddRequestDocumentToBatch.InnerText = ListLangData(2).Lang
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 2, -1, langID, LstrPathTrans)
            ' The first and third labels change with Action. Create-document and add-to-batch
            ' modes share one pair, transfer-for-receive mode has its own first label, and every
            ' other mode gets the batch labels.
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                Me.lb1.Text = ListLangData(9).Lang '"ดึงข้อมูลบิลต้นทาง"
                Me.lb3.Text = ListLangData(10).Lang ' "ไปยัง"

            ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then
                Me.lb1.Text = ListLangData(11).Lang 'สร้างเอกสารใบรับสินค้า 
                Me.lb3.Text = ListLangData(10).Lang ' "ไปยัง"
            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestBatch Then
                Me.lb1.Text = ListLangData(0).Lang 'สร้าง Batch
                Me.lb3.Text = ListLangData(2).Lang ' อินเวนทอรี่ โรงงาน
            Else
                Me.lb1.Text = ListLangData(0).Lang 'สร้าง Batch
                Me.lb3.Text = ListLangData(2).Lang ' อินเวนทอรี่ โรงงาน
            End If
            Me.lb2.Text = ListLangData(1).Lang ' อินเวนทอรี่ โรงงาน
            Me.lb4.Text = ListLangData(3).Lang '"วันที่"
            Me.lb5.Text = ListLangData(4).Lang '"สถานะ"
            Me.lb6.Text = ListLangData(5).Lang ' "ถึง"
            Me.lb7.Text = ListLangData(6).Lang '"วันที่"
            Me.chkDelivery.Text = ListLangData(7).Lang '"เอกสารจัดส่ง"
            Me.chkIncludeNoDelivery.Text = ListLangData(8).Lang ' "ไม่จัดส่ง"
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10010, 3, -1, langID, LstrPathTrans)
            lh1 = ListLangData(0).Lang ' "เลขที่เอกสาร"
            lh2 = ListLangData(1).Lang ' "ต้นทาง"
            lh3 = ListLangData(2).Lang ' "ปลายทาง"
            lh4 = ListLangData(3).Lang ' "วันที่"
            ' In LoadForCreateDocument mode the fifth header shows entry 6 instead of the status
            ' text at entry 4. The grid cells in that column still come from ShowStatusName.
            If Request.QueryString("Action") IsNot Nothing AndAlso Request.QueryString("Action") = ActionForm.LoadForCreateDocument Then
                lh5 = ListLangData(6).Lang ' "เลขที่เอกสารโอน"
            Else
                lh5 = ListLangData(4).Lang ' "สถานะ"
            End If

            lh6 = ListLangData(5).Lang ' "หมายเหตุ"
            lh7 = ListLangData(7).Lang ' หมายเหตุเอกสารจัดส่ง
        Catch ex As Exception

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Renders the document search result as an HTML table into responseText, 500 rows per page,
    ''' with columns and link targets chosen by the Action query value. In add-to-batch mode each
    ''' row has a checkbox read by DoAddRequestDocumentToBatch_ServerClick. Otherwise each document
    ''' number is a link that loads that document into the opener window and closes this popup.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentResult_Data))

        Dim p_cUrl As String = ""
        Dim i As Integer = 0
        Dim countData As Integer = 0
        Dim j As Integer = 0
        Dim page As Integer

        ' The page number comes from the posted ddlDisplay select, and is 1 when nothing was
        ' posted. When the posted value is not numeric, a numeric ddlDisplay query value is used
        ' instead.
        If Request.Form("ddlDisplay") Is Nothing Then
            page = 1
        Else
            If IsNumeric(Request.Form("ddlDisplay")) Then
                page = CInt(Request.Form("ddlDisplay"))
            ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
                page = CInt(Request.QueryString("ddlDisplay"))
            End If

        End If

        Dim PageSize As Double = 500.0
        Dim countPage As Double = 0.0
        Dim countRecord As Double = 0.0
        Dim startShow As Integer = 0
        Dim endShow As Integer = 0
        ' Both branches of the head-office test build the same URL. It uses Action 4
        ' (LoadForCreateDocument) when picking a source for a new document, and Action 2
        ' (LoadNewDocument) otherwise.
        If headHQOrBranch = 1 Then
            If (Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument) Then

                p_cUrl = Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadForCreateDocument & pms_url
            Else
                p_cUrl = Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url
            End If
        Else
            If (Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument) Then

                p_cUrl = Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadForCreateDocument & pms_url
            Else
                p_cUrl = Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url
            End If
        End If
        ' The close button reloads the calling form in the opener with Action 2 for the current
        ' DocumentID and DocumentShopID, which are also sent as the Old values, and then closes
        ' this popup.
        DoCloseWindow.Attributes("onclick") = "javascript:window.parent.opener.document.location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadNewDocument & "&DocumentID=" & QueryUrlValue("DocumentID") & "&DocumentShopID=" & QueryUrlValue("DocumentShopID") & "&OldDocumentID=" & QueryUrlValue("DocumentID") & "&OldDocumentShopID=" & QueryUrlValue("DocumentShopID") & pms_url) & "';window.close();"

        ' trPMD is hidden in receive-from-transfer mode. SearchDocument hides it for add-to-batch
        ' mode, and the batch overloads always hide it.
        If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
            trPMD.Style.Add("display", "none")
        End If
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("<table class=" & Chr(34) & "adminlist" & Chr(34) & " " & "cellspacing" & Chr(34) & "1" & Chr(34) & ">")
        sb.Append("<thead>")
        sb.Append("<tr style=" & Chr(34) & "height:30px;" & Chr(34) & ">")
        sb.Append("<th style=" & Chr(34) & "width:2%;" & Chr(34) & ">#</th>")
        ' The header gains a select-all checkbox column only in add-to-batch mode, and an extra
        ' lh7 column only in receive-from-transfer mode. These match the extra cells each row
        ' writes in those modes.
        If Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
            sb.Append("<th style=" & Chr(34) & "width:2%;" & Chr(34) & "><input type=" & Chr(34) & "checkbox" & Chr(34) & " id=" & Chr(34) & "chks_11" & Chr(34) & " type=" & Chr(34) & "checkbox" & Chr(34) & " class=" & Chr(34) & "chks_11" & Chr(34) & "></th>")
        End If
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh1 & "</th>")

        If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
            sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & ">" & lh7 & "</th>")
        End If
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh2 & "</th>") 'ต้นทาง
        sb.Append(" <th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh3 & "</th>") 'ปลายทาง
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & ">" & lh5 & "</th>") 'สถานะ/เลขที่เอกสารโอน
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & ">" & lh6 & "</th>") 'หมายเหตุ
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        If objData.Count > 0 Then
            countRecord = objData.Count
            ' countPage is ceil(records / 500), formatted with "{0:N}" and parsed back, which
            ' keeps the same whole number. Example: 1234 records give 2.468, so 3 pages. Page 2
            ' shows indexes 500 to 999, page 3 shows 1000 to 1233, and a requested page 7 is
            ' clamped to 3.
            countPage = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling((countRecord / PageSize))))

            If page > countPage Then
                page = countPage
                startShow = (countPage - 1) * Convert.ToInt32(PageSize)
            Else
                startShow = (page - 1) * Convert.ToInt32(PageSize)
            End If

            ' Only the last page ends at the final record; every earlier page ends 499 rows after
            ' its start.
            If page = countPage Then
                endShow = Convert.ToInt32(countRecord) - 1
            Else
                endShow = (startShow + (Convert.ToInt32(PageSize) - 1))
            End If

            For j = startShow To endShow
                ' countData flips between 1 and 0, so rows alternate between the row1 and row0
                ' classes, starting with row1 on every page.
                If (countData = 0) Then
                    sb.Append("<tr class=" & Chr(34) & "row1" & Chr(34) & " " & ">")

                    countData = 1
                Else
                    sb.Append("<tr class=" & Chr(34) & "row0" & Chr(34) & " " & ">")
                    countData = 0
                End If
                ' The row number is the record's position in the whole result (j + 1), not its
                ' position within the page, so page 2 starts at 501.
                sb.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & ">" & j + 1 & "</td>")
                If Request.QueryString("Action") IsNot Nothing And Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                    ' Each checkbox is named chk and carries "DocumentID-DocumentShopID". The
                    ' browser posts all checked values under that one name, and
                    ' DoAddRequestDocumentToBatch_ServerClick splits them on commas and then on
                    ' the dash.
                    sb.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><input type=" & Chr(34) & "checkbox" & Chr(34) & " id=" & Chr(34) & "cb" & j & Chr(34) & " class=" & Chr(34) & "chks_12" & Chr(34) & " name=" & Chr(34) & "chk" & Chr(34) & " value=" & Chr(34) & objData(j).DocumentID & "-" & objData(j).DocumentShopID & Chr(34) & "></td>")
                    sb.Append("<td> " & Server.HtmlEncode(objData(j).DocumentNumber) & " </td>")
                Else
                    ' The URL is escaped for a JavaScript string first and then for the HTML
                    ' attribute, because it sits in a single-quoted script string inside a
                    ' double-quoted onclick. It carries the chosen document's IDs and status, the
                    ' current page's document as the Old values, the document's source inventory
                    ' as RefDocumentShopID and its destination as invID.
                    sb.Append("<td><a href=" & Chr(34) & "#" & Chr(34) & " onclick=" & Chr(34) & "javascript:window.parent.opener.document.location.href='" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(p_cUrl & "&DocumentID=" & objData(j).DocumentID & "&DocumentShopID=" & objData(j).DocumentShopID & "&OldDocumentID=" & QueryUrlValue("DocumentID") & "&OldDocumentShopID=" & QueryUrlValue("DocumentShopID") & "&DocumentStatus=" & objData(j).DocumentStatus & "&RefDocumentShopID=" & objData(j).DocumentInventoryID & "&invID=" & objData(j).DocumentToInventoryID)) & "';window.close();" & Chr(34) & ">" & Server.HtmlEncode(objData(j).DocumentNumber) & "</a></td>")
                End If
                If Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
                    sb.Append("<td>" & Server.HtmlEncode(objData(j).DocumentRefNumber) & "</td>")
                End If
                sb.Append("<td>" & CStr(objData(j).DocumentDate) & "</td>")
                ' Create-document, add-to-batch and transfer-for-receive modes take status names
                ' from the create-document list and show the source inventory name. All other
                ' modes use the normal status list and show the destination inventory name.
                If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Or Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                    sb.Append("<td>" & Me.ShowStatusName(objData(j).DocumentStatus, ActionSearchForm.SearchDocumentForCreateROPO) & "</td>")


                    sb.Append("<td>" & Server.HtmlEncode(objData(j).DocumentInvetoryName) & "</td>")
                ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then

                    sb.Append("<td>" & Me.ShowStatusName(objData(j).DocumentStatus, ActionSearchForm.SearchDocumentForCreateROPO) & "</td>")

                    sb.Append("<td>" & Server.HtmlEncode(objData(j).DocumentInvetoryName) & "</td>")
                Else
                    sb.Append("<td>" & Me.ShowStatusName(objData(j).DocumentStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")

                    sb.Append("<td>" & Server.HtmlEncode(objData(j).DocumentToInventoryName) & "</td>")
                End If

                sb.Append("<td>" & Server.HtmlEncode(objData(j).DocumentNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If

        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        ' The summary reads "View first-last of total". With an empty result, start and end stay
        ' 0, giving "View 1-1 of 0", and the page select has no options because countPage is 0.
        sb.Append("<td colspan=" & Chr(34) & "7" & Chr(34) & ">")
        sb.Append("<div class=" & Chr(34) & "pagination" & Chr(34) & ">")
        sb.Append("<span>View  " & startShow + 1 & "-" & endShow + 1 & " of " & Format(countRecord, "#,##0") & "</span>  ")
        sb.Append("<span>  Page</span>")
        ' Changing this select submits the form. Page_Load then sees the posted ddlDisplay and
        ' reruns the search, so the chosen page is rendered.
        sb.Append("<select name=" & Chr(34) & "ddlDisplay" & Chr(34) & " id=" & Chr(34) & "ddlDisplay" & Chr(34) & " style=" & Chr(34) & "width:50px;" & Chr(34) & " onchange=" & Chr(34) & "submit()" & Chr(34) & ">")
        For i = 1 To countPage
            If i = page Then
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & " selected=" & Chr(34) & "selected" & Chr(34) & ">" & i & "</option>")
            Else
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & ">" & i & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")
        Me.responseText.InnerHtml = sb.ToString

    End Sub
    ''' <summary>
    ''' Renders batch search results for SearchRequestBatch with the same 500-row paging as the
    ''' document grid. Each batch number links the opener to the calling form with Action 2, passing
    ''' DocumentBatchID as DocumentID and BatchStatus as DocumentStatus, and then closes this popup.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentBatchResult_Data))
        Dim p_cUrl As String = ""
        Dim i As Integer = 0
        Dim countData As Integer = 0
        Dim j As Integer = 0
        Dim page As Integer

        If Request.Form("ddlDisplay") Is Nothing Then
            page = 1
        Else
            If IsNumeric(Request.Form("ddlDisplay")) Then
                page = CInt(Request.Form("ddlDisplay"))
            ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
                page = CInt(Request.QueryString("ddlDisplay"))
            End If

        End If

        Dim PageSize As Double = 500.0
        Dim countPage As Double = 0.0
        Dim countRecord As Double = 0.0
        Dim startShow As Integer = 0
        Dim endShow As Integer = 0
        ' Every batch link opens the batch with LoadNewDocument; unlike the document grid, there
        ' is no create-document variant.
        p_cUrl = Server.UrlEncode(requestFormID) & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url

        trPMD.Style.Add("display", "none")
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("<table class=" & Chr(34) & "adminlist" & Chr(34) & " " & "cellspacing" & Chr(34) & "1" & Chr(34) & ">")
        sb.Append("<thead>")
        sb.Append("<tr style=" & Chr(34) & "height:30px;" & Chr(34) & ">")
        sb.Append("<th style=" & Chr(34) & "width:2%;" & Chr(34) & ">#</th>")

        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh1 & "</th>") 'เลขที่เอกสาร
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh2 & "</th>") ' วันที่
        sb.Append(" <th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh3 & "</th>") 'สถานะ
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & ">" & lh6 & "</th>") 'หมายเหตุ
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        If objData.Count > 0 Then
            countRecord = objData.Count
            countPage = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling((countRecord / PageSize))))

            If page > countPage Then
                page = countPage
                startShow = (countPage - 1) * Convert.ToInt32(PageSize)
            Else
                startShow = (page - 1) * Convert.ToInt32(PageSize)
            End If

            If page = countPage Then
                endShow = Convert.ToInt32(countRecord) - 1
            Else
                endShow = (startShow + (Convert.ToInt32(PageSize) - 1))
            End If

            For j = startShow To endShow
                If (countData = 0) Then
                    sb.Append("<tr class=" & Chr(34) & "row1" & Chr(34) & " " & ">")

                    countData = 1
                Else
                    sb.Append("<tr class=" & Chr(34) & "row0" & Chr(34) & " " & ">")
                    countData = 0
                End If
                sb.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & ">" & j + 1 & "</td>")
                ' Same two-level escaping as in the document grid: first for a JavaScript string,
                ' then for the HTML attribute.
                sb.Append("<td><a href=" & Chr(34) & "#" & Chr(34) & " onclick=" & Chr(34) & "javascript:window.parent.opener.document.location.href='" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(p_cUrl & "&DocumentID=" & objData(j).DocumentBatchID & "&DocumentShopID=" & objData(j).DocumentShopID & "&OldDocumentID=" & QueryUrlValue("DocumentID") & "&OldDocumentShopID=" & QueryUrlValue("DocumentShopID") & "&DocumentStatus=" & objData(j).BatchStatus & "&RefDocumentShopID=" & objData(j).DocumentRefShopID)) & "';window.close();" & Chr(34) & ">" & Server.HtmlEncode(objData(j).BatchNumber) & "</a></td>")
                sb.Append("<td>" & CStr(objData(j).BatchDate) & "</td>")
                sb.Append("<td>" & Me.ShowStatusName(objData(j).BatchStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")
                sb.Append("<td>" & Server.HtmlEncode(objData(j).BatchNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If

        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        ' The footer spans the five columns of this grid.
        sb.Append("<td colspan=" & Chr(34) & "5" & Chr(34) & ">")
        sb.Append("<div class=" & Chr(34) & "pagination" & Chr(34) & ">")
        sb.Append("<span>View  " & startShow + 1 & "-" & endShow + 1 & " of " & Format(countRecord, "#,##0") & "</span>  ")
        sb.Append("<span>  Page</span>")
        sb.Append("<select name=" & Chr(34) & "ddlDisplay" & Chr(34) & " id=" & Chr(34) & "ddlDisplay" & Chr(34) & " style=" & Chr(34) & "width:50px;" & Chr(34) & " onchange=" & Chr(34) & "submit()" & Chr(34) & ">")
        For i = 1 To countPage
            If i = page Then
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & " selected=" & Chr(34) & "selected" & Chr(34) & ">" & i & "</option>")
            Else
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & ">" & i & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")
        Me.responseText.InnerHtml = sb.ToString

    End Sub

    ''' <summary>
    ''' Print-selection grid for SearchBatchNumberForPrint; ForPrintTranfer only distinguishes this
    ''' overload from the link version. Rows carry checkboxes instead of links, and their checked
    ''' values are what DoPrintDocTransfer_ServerClick sends to the report.
    ''' </summary>
    Sub ShowReport(ByVal objData As List(Of SearchDocumentBatchResult_Data), ForPrintTranfer As Boolean)
        Dim p_cUrl As String = ""
        Dim i As Integer = 0
        Dim countData As Integer = 0
        Dim j As Integer = 0
        Dim page As Integer

        If Request.Form("ddlDisplay") Is Nothing Then
            page = 1
        Else
            If IsNumeric(Request.Form("ddlDisplay")) Then
                page = CInt(Request.Form("ddlDisplay"))
            ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
                page = CInt(Request.QueryString("ddlDisplay"))
            End If

        End If

        Dim PageSize As Double = 500.0
        Dim countPage As Double = 0.0
        Dim countRecord As Double = 0.0
        Dim startShow As Integer = 0
        Dim endShow As Integer = 0
        p_cUrl = requestFormID & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url

        trPMD.Style.Add("display", "none")
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("<table class=" & Chr(34) & "adminlist" & Chr(34) & " " & "cellspacing" & Chr(34) & "1" & Chr(34) & ">")
        sb.Append("<thead>")
        sb.Append("<tr style=" & Chr(34) & "height:30px;" & Chr(34) & ">")
        sb.Append("<th style=" & Chr(34) & "width:2%;" & Chr(34) & ">#</th>")
        sb.Append("<th style=" & Chr(34) & "width:2%;" & Chr(34) & "><input type=" & Chr(34) & "checkbox" & Chr(34) & " id=" & Chr(34) & "chks_11" & Chr(34) & " type=" & Chr(34) & "checkbox" & Chr(34) & " class=" & Chr(34) & "chks_11" & Chr(34) & "></th>")
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh1 & "</th>") 'เลขที่เอกสาร
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh2 & "</th>") ' วันที่
        sb.Append(" <th nowrap=" & Chr(34) & "nowrap" & Chr(34) & " style=" & Chr(34) & "width:15%;" & Chr(34) & ">" & lh3 & "</th>") 'สถานะ
        sb.Append("<th nowrap=" & Chr(34) & "nowrap" & Chr(34) & ">" & lh6 & "</th>") 'หมายเหตุ
        sb.Append("</tr>")
        sb.Append("<thead>")
        sb.Append("<tbody>")
        If objData.Count > 0 Then
            countRecord = objData.Count
            countPage = Convert.ToDouble(String.Format("{0:N}", Math.Ceiling((countRecord / PageSize))))

            If page > countPage Then
                page = countPage
                startShow = (countPage - 1) * Convert.ToInt32(PageSize)
            Else
                startShow = (page - 1) * Convert.ToInt32(PageSize)
            End If

            If page = countPage Then
                endShow = Convert.ToInt32(countRecord) - 1
            Else
                endShow = (startShow + (Convert.ToInt32(PageSize) - 1))
            End If

            For j = startShow To endShow
                If (countData = 0) Then
                    sb.Append("<tr class=" & Chr(34) & "row1" & Chr(34) & " " & ">")

                    countData = 1
                Else
                    sb.Append("<tr class=" & Chr(34) & "row0" & Chr(34) & " " & ">")
                    countData = 0
                End If
                sb.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & ">" & j + 1 & "</td>")

                ' The value "DocumentBatchID-DocumentShopID" is split on the dash by
                ' DoPrintDocTransfer_ServerClick into two parallel ID arrays.
                sb.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><input type=" & Chr(34) & "checkbox" & Chr(34) & " id=" & Chr(34) & "cb" & j & Chr(34) & " class=" & Chr(34) & "chks_12" & Chr(34) & " name=" & Chr(34) & "chk" & Chr(34) & " value=" & Chr(34) & objData(j).DocumentBatchID & "-" & objData(j).DocumentShopID & Chr(34) & "></td>")
                sb.Append("<td>" & Server.HtmlEncode(objData(j).BatchNumber) & "</a></td>")
                sb.Append("<td>" & CStr(objData(j).BatchDate) & "</td>")
                sb.Append("<td>" & Me.ShowStatusName(objData(j).BatchStatus, ActionSearchForm.SearchDocumentNormal) & "</td>")
                sb.Append("<td>" & Server.HtmlEncode(objData(j).BatchNote) & "</td>")
                sb.Append("</tr>")
            Next
        End If

        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr>")
        sb.Append("<td colspan=" & Chr(34) & "7" & Chr(34) & ">")
        sb.Append("<div class=" & Chr(34) & "pagination" & Chr(34) & ">")
        sb.Append("<span>View  " & startShow + 1 & "-" & endShow + 1 & " of " & Format(countRecord, "#,##0") & "</span>  ")
        sb.Append("<span>  Page</span>")
        sb.Append("<select name=" & Chr(34) & "ddlDisplay" & Chr(34) & " id=" & Chr(34) & "ddlDisplay" & Chr(34) & " style=" & Chr(34) & "width:50px;" & Chr(34) & " onchange=" & Chr(34) & "submit()" & Chr(34) & ">")
        For i = 1 To countPage
            If i = page Then
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & " selected=" & Chr(34) & "selected" & Chr(34) & ">" & i & "</option>")
            Else
                sb.Append("<option value=" & Chr(34) & i & Chr(34) & ">" & i & "</option>")
            End If
        Next
        sb.Append("</select>")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")
        Me.responseText.InnerHtml = sb.ToString

    End Sub
    ''' <summary>
    ''' Fills the start-year select; ShowDueYear fills the matching end-year select with the same
    ''' list. Each fill clears its items first, so a repeated call does not duplicate entries.
    ''' </summary>
    Sub ShowYear()


        RdoDocs_DdlYear.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDocs_DdlYear.Items.Add(item)
            Next
        End If


    End Sub
    Sub ShowDueYear()


        RdoDoce_DdlYear.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDoce_DdlYear.Items.Add(item)
            Next
        End If


    End Sub

    Sub ShowMonth()


        RdoDocs_DdlMonth.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDocs_DdlMonth.Items.Add(item)
            Next
        End If


    End Sub
    Sub ShowDueMonth()


        RdoDoce_DdlMonth.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDoce_DdlMonth.Items.Add(item)
            Next
        End If


    End Sub
    ''' <summary>
    ''' Day entries come from Shops.DropDownListDate.Day without regard to the month. A combination
    ''' such as the 31st of a shorter month is only rejected later, when New Date is built from the
    ''' three selects.
    ''' </summary>
    Sub ShowDay()


        RdoDocs_DdlDay.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDocs_DdlDay.Items.Add(item)
            Next
        End If


    End Sub
    Sub ShowDueDay()


        RdoDoce_DdlDay.Items.Clear()
        Dim lst As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value

                RdoDoce_DdlDay.Items.Add(item)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Fills the status filter from the list chosen by action. Page_Load then selects 2 or 1, so
    ''' the chosen list must contain that value.
    ''' </summary>
    Sub ShowDocumentStatus(ByVal action As ActionSearchForm)
        Dim lst As List(Of ListItem_Data)
        Select Case action
            Case ActionSearchForm.SearchDocumentForCreateROPO
                lst = Documents.Status(langID, Documents.ActionForm.LoadForCreateDocument)
            Case ActionSearchForm.SearchDocumentNormal
                lst = Documents.Status(langID)
        End Select

        ddlDocumentStatus.Items.Clear()


        If lst.Count > 0 Then
            For i = 0 To lst.Count - 1
                Dim item As New ListItem
                item.Text = lst(i).Text
                item.Value = lst(i).Value


                ddlDocumentStatus.Items.Add(item)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Builds the source-inventory select from ListInventoryName for this role and document type,
    ''' or from Shops.GetInventoryView when that call returns none. A "Select All:" entry goes on
    ''' top, and its value joins -1 with every listed ID; for example, inventories 3 and 7 give
    ''' "-1,3,7". Finally the InvenID query value is selected.
    ''' </summary>
    Sub ShopInfo(ByVal selShop As Integer)
        Dim i As Integer
        Dim lst As New List(Of Shop_Data)
        Dim lstInventory As New List(Of ListInventory_Data)
        Dim inventoryID As String = "-1"
        Me.objInv.ListInventoryName(staffRoleID, documentTypeID, lstInventory)
        If lstInventory.Count > 0 Then

            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To lstInventory.Count - 1
                    ddlInv.Items.Insert(i, lstInventory(i).InventoryName)
                    ddlInv.Items(i).Value = lstInventory(i).InventoryID
                    inventoryID &= "," & lstInventory(i).InventoryID.ToString
                Next
            End If


        Else
            lst = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)

            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To lst.Count - 1
                    ddlInv.Items.Insert(i, lst(i).ProductLevelName)
                    ddlInv.Items(i).Value = lst(i).ProductLevelID
                    inventoryID &= "," & lst(i).ProductLevelID.ToString
                Next
            End If
        End If


        ddlInv.Items.Insert(0, "Select All:")
        ddlInv.Items(0).Value = inventoryID
        If ddlInv.Items.Count > 0 Then
            Me.ddlInv.SelectedValue = Request.QueryString("InvenID")
        End If
    End Sub
    ''' <summary>
    ''' Fills the destination select for the source currently selected in ddlInv. fromInvID is used
    ''' only when ListInventoryViewForSelectInventory returns nothing and Shops.GetToInventoryView
    ''' is queried instead. The String overload has the same body apart from the type of fromInvID.
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim i As Integer
        Dim lst As New List(Of Shop_Data)
        Dim lstInventory As New List(Of ListInventory_Data)
        Me.objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, documentTypeID, lstInventory)
        If lstInventory.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To lstInventory.Count - 1
                    ddlToInv.Items.Insert(i, lstInventory(i).InventoryName)
                    ddlToInv.Items(i).Value = lstInventory(i).InventoryID
                Next
            End If


        Else
            lst = Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)

            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To lst.Count - 1
                    ddlToInv.Items.Insert(i, lst(i).ProductLevelName)
                    ddlToInv.Items(i).Value = lst(i).ProductLevelID
                Next
            End If
        End If
        ' Tries to preselect the destination with value 1. If no such item exists, the error is
        ' ignored and no destination is preselected.
        If ddlToInv.Items.Count > 0 Then
            Try
                Me.ddlToInv.SelectedValue = 1
            Catch ex As Exception

            End Try
        End If
        ' The "Selete:" entry is added after the preselection, so it does not take it over. Its
        ' value -1 is what SearchDocument reads as "all destinations".
        ddlToInv.Items.Insert(0, "Selete:")
        ddlToInv.Items(0).Value = -1
    End Sub
    ''' <summary>
    ''' String overload, chosen when the source ID comes straight from a query value or from
    ''' ddlInv.SelectedValue.
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As String)
        Dim i As Integer
        Dim lst As New List(Of Shop_Data)
        Dim lstInventory As New List(Of ListInventory_Data)
        Me.objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, documentTypeID, lstInventory)
        If lstInventory.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To lstInventory.Count - 1
                    ddlToInv.Items.Insert(i, lstInventory(i).InventoryName)
                    ddlToInv.Items(i).Value = lstInventory(i).InventoryID
                Next
            End If


        Else
            lst = Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)

            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To lst.Count - 1
                    ddlToInv.Items.Insert(i, lst(i).ProductLevelName)
                    ddlToInv.Items(i).Value = lst(i).ProductLevelID
                Next
            End If
        End If
        If ddlToInv.Items.Count > 0 Then
            Try
                Me.ddlToInv.SelectedValue = 1
            Catch ex As Exception

            End Try
        End If
        ddlToInv.Items.Insert(0, "Selete:")
        ddlToInv.Items(0).Value = -1
    End Sub
    ''' <summary>
    ''' Turns the filters into a destination list, runs the module search that matches the Action
    ''' query value, and hands the results to the matching ShowReport overload. A docStatus of -1
    ''' means all statuses, and is expanded into an explicit list for the modes that take status
    ''' text.
    ''' </summary>
    Sub SearchDocument(ByVal documentTypeID As Integer, ByVal docStatus As Integer, ByVal cInvID As String, ByVal toInvID As String, ByVal startDate As Date, ByVal endDate As Date)
        Dim arrObj As List(Of ListInventory_Data)
        Dim resultText As String = ""
        arrObj = New List(Of ListInventory_Data)
        Me.objInv.ListInventoryName(staffRoleID, documentTypeID, arrObj, resultText)
        Dim docStatusText As String
        Dim strInvID As String = "0"
        ' When a destination is chosen, strInvID is that destination. When "Selete:" (-1) is
        ' chosen and the source has destinations, strInvID becomes "0" followed by each
        ' destination ID; for example, destinations 4 and 9 give "0,4,9". If the lookup fails or
        ' returns nothing, the raw toInvID is passed on, including -1.
        If Me.objInv.ListInventoryViewForSelectInventory(cInvID, documentTypeID, arrObj, resultText) = True Then
            If arrObj.Count > 0 Then
                If toInvID = -1 Then
                    If arrObj.Count > 0 Then
                        For i = 0 To arrObj.Count - 1
                            If strInvID = "" Then
                                strInvID = arrObj(i).InventoryID
                            Else
                                strInvID &= "," & arrObj(i).InventoryID

                            End If
                        Next

                    End If
                Else
                    strInvID = toInvID
                End If

            Else
                strInvID = toInvID
            End If
        Else
            strInvID = toInvID
        End If

        Dim arrData As List(Of SearchDocumentResult_Data) = New List(Of SearchDocumentResult_Data)
        Dim arrDataBatch As List(Of SearchDocumentBatchResult_Data) = New List(Of SearchDocumentBatchResult_Data)
        docStatusText = ""

        ' The Action value picks one search, and a missing Action runs the general
        ' transfer-or-request search.
        If Request.QueryString("Action") IsNot Nothing Then
            If Request.QueryString("Action") = ActionForm.LoadForCreateDocument Then
                ' In create-document mode, "all statuses" becomes "2,3".
                If docStatus = -1 Then
                    docStatusText = "2,3"
                Else
                    docStatusText = CStr(docStatus)
                End If
                arrData = objInv.SearchRequestDocumentToCreateNewTransferDocument(RequestDocumentTypeID, docStatusText, startDate, endDate, strInvID, cInvID, Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
                ShowReport(arrData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestForAddtoBatch Then
                ' Add-to-batch mode takes no status filter. It searches by the selected source,
                ' which may be the Select All ID list, rather than by strInvID.
                trPMD.Style.Add("display", "none")
                arrData = Me.objInv.Batch_SearchRequestDocumentForAddToBatch(documentTypeID, startDate, endDate, ddlInv.SelectedValue, Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
                ShowReport(arrData)

            ElseIf Request.QueryString("Action") = ActionForm.SearchRequestBatch Then
                ' Batch searches expand "all statuses" to "1,2,3,4,99". They filter by the InvenID
                ' from the query string, not by the source select.
                If docStatus = -1 Then
                    docStatusText = "1,2,3,4,99"
                Else
                    docStatusText = CStr(docStatus)
                End If

                arrDataBatch = Me.objInv.Batch_SearchRequestBatch(documentTypeID, docStatusText, startDate, endDate, CStr(InvId), Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
                ShowReport(arrDataBatch)
            ElseIf Request.QueryString("Action") = ActionForm.SearchTranferDocumentForCreateDocument Then

                ' Transfer-for-receive mode searches by TranferDocumentTypeID instead of
                ' documentTypeID and takes no status filter.
                arrData = Me.objInv.SearchTransferDocumentToCreateNewRODocument(TranferDocumentTypeID, startDate, endDate, strInvID, cInvID)
                ShowReport(arrData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchRecieveFromTranferDocument Then
                arrData = Me.objInv.SearchROFromTransferDocument(documentTypeID, docStatus, startDate, endDate, cInvID)
                ShowReport(arrData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchStockCountAndRequestDocument Then
                arrData = Me.objInv.StockCountAndRequest_SearchDocument(1, docStatus, startDate, endDate, cInvID, strInvID, Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)

                ShowReport(arrData)
            ElseIf Request.QueryString("Action") = ActionForm.SearchBatchNumberForPrint Then
                If docStatus = -1 Then
                    docStatusText = "1,2,3,4,99"
                Else
                    docStatusText = CStr(docStatus)
                End If
                arrDataBatch = Me.objInv.Batch_SearchRequestBatch(documentTypeID, docStatusText, startDate, endDate, CStr(InvId), Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
                ' Passing True selects the checkbox overload of ShowReport used for printing.
                ShowReport(arrDataBatch, True)


            Else
                arrData = Me.objInv.SearchTransferOrRequestDocument(documentTypeID, docStatus, startDate, endDate, cInvID, strInvID, Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
                ShowReport(arrData)
            End If
        Else
            arrData = Me.objInv.SearchTransferOrRequestDocument(documentTypeID, docStatus, startDate, endDate, cInvID, strInvID, Me.chkDelivery.Checked, Me.chkIncludeNoDelivery.Checked)
            ShowReport(arrData)
        End If
    End Sub


    ''' <summary>
    ''' Adds each "docID-shopID" entry to the loaded batch through the module. Every entry is
    ''' attempted even after one fails, and the result is True only when all succeed. Example: with
    ''' three entries where the second fails, the third is still added and False is returned.
    ''' resultText is shared, so it keeps whatever the last call wrote. The docData parameter here
    ''' is the batch object, not the field of the same name.
    ''' </summary>
    Function AddRequestDocumentToBatch(ByVal docData As RequestAndPrepareBatch_Data, ByVal docParam As String(), ByRef resultText As String) As Boolean
        Dim bResult As Boolean = True
        For i = 0 To docParam.Length - 1
            Dim _param As String = docParam(i)
            Dim _arrparam() As String = _param.Split("-")
            Dim docID As Integer = CInt(_arrparam(0))
            Dim docShopId As Integer = CInt(_arrparam(1))

            If objInv.RequestPrepareBatch_AddDocumentDataInToBatch(docID, docShopId, docData, resultText) AndAlso bResult Then
                bResult = True
            Else
                bResult = False

            End If
        Next
        Return bResult
    End Function
    ''' <summary>
    ''' Loads the batch identified by DocID and ShopID, with the old document IDs as reference, into
    ''' docBatchData. AddRequestDocumentToBatch relies on this having succeeded first.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean

        If Me.objInv.RequestPrepareBatch_LoadDocumentBatchDetail(DocID, ShopID, oldDocID, oldShopID, Me.docBatchData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads document detail into docData, passing the IDs docData currently holds as the two
    ''' reference arguments.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String) As Boolean

        If Me.objInv.LoadDocumentDetail(DocID, ShopID, False, Me.docData.DocumentID, Me.docData.DocumentShopID, docData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Looks up a status ID in the chosen status list. The list is fetched afresh on each call,
    ''' which happens once per grid row. The last matching entry wins, and an unknown ID yields an
    ''' empty string.
    ''' </summary>
    Function ShowStatusName(statusID As Integer, ByVal action As ActionSearchForm) As String
        Dim lst As List(Of ListItem_Data)
        Dim value As String = ""
        Select Case action
            Case ActionSearchForm.SearchDocumentForCreateROPO
                lst = Documents.Status(langID, Documents.ActionForm.LoadForCreateDocument)
            Case ActionSearchForm.SearchDocumentNormal
                lst = Documents.Status(langID)
        End Select
        If lst.Count > 0 Then

            For i = 0 To lst.Count - 1
                If lst(i).Value = statusID Then

                    value = lst(i).Text
                End If

            Next
        End If
        ShowStatusName = value
    End Function

    ''' <summary>
    ''' URL-encodes a raw query value so it can be copied into another URL without its characters
    ''' changing that URL's query structure.
    ''' </summary>
    Private Function QueryUrlValue(ByVal name As String) As String
        Return Server.UrlEncode(Request.QueryString(name))
    End Function

    ''' <summary>
    ''' Runs at the end of every request and closes both connections, including the head-office one
    ''' when it was never opened.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Runs the search with dates built from the six selects. New Date rejects impossible dates,
    ''' such as day 31 with month 2, and that error's message is shown HTML-encoded in msgResponse
    ''' instead of a result grid.
    ''' </summary>
    Protected Sub btnSearchDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchDocument.ServerClick
        Try
            If RdoDocs_DdlYear.SelectedValue > -1 And RdoDocs_DdlMonth.SelectedValue > -1 And RdoDocs_DdlDay.SelectedValue > -1 And RdoDoce_DdlYear.SelectedValue > -1 And RdoDoce_DdlMonth.SelectedValue > -1 And RdoDoce_DdlDay.SelectedValue > -1 Then
                Dim startDate As Date = New Date(CInt(Me.RdoDocs_DdlYear.SelectedValue), CInt(Me.RdoDocs_DdlMonth.SelectedValue), CInt(Me.RdoDocs_DdlDay.SelectedValue))
                Dim endDate As Date = New Date(CInt(Me.RdoDoce_DdlYear.SelectedValue), CInt(Me.RdoDoce_DdlMonth.SelectedValue), CInt(Me.RdoDoce_DdlDay.SelectedValue))
                SearchDocument(documentTypeID, CInt(Me.ddlDocumentStatus.SelectedValue), Me.ddlInv.SelectedValue, Me.ddlToInv.SelectedValue, startDate, endDate)

            End If
        Catch ex As Exception
            msgResponse.Text = Server.HtmlEncode(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Returns to the calling form with Action 1 (LoadOldDocument) for the current DocumentID and
    ''' DocumentShopID.
    ''' </summary>
    Protected Sub btnBack_ServerClick(sender As Object, e As EventArgs) Handles btnBack.ServerClick

        Dim pUrl As String = ""
        pUrl = Server.UrlEncode(requestFormID) + ".aspx?Action=" & ActionForm.LoadOldDocument & pms_url
        Response.Redirect(pUrl & "&DocumentID=" & QueryUrlValue("DocumentID") & "&DocumentShopID=" & QueryUrlValue("DocumentShopID"))
    End Sub

    ''' <summary>
    ''' Refills the destinations whenever the source changes, so the destination list always belongs
    ''' to the selected source.
    ''' </summary>
    Protected Sub ddlInv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlInv.SelectedIndexChanged
        ToShopInfo(0, ddlInv.SelectedValue)
    End Sub

    ''' <summary>
    ''' Reads the checked request documents and loads the batch named by the page's DocumentID,
    ''' DocumentShopID and Old values. It then adds every checked document to that batch and, on
    ''' success, reloads this page in add-to-batch mode. A failure leaves the page in place with
    ''' resultText in msgResponse.
    ''' </summary>
    Protected Sub DoAddRequestDocumentToBatch_ServerClick(sender As Object, e As EventArgs) Handles DoAddRequestDocumentToBatch.ServerClick

        Dim chkStr As String = ""
        Dim resultText As String = ""
        ' All checked chk boxes arrive as one comma-joined value, such as "12-3,15-3". When no box
        ' is checked the value is Nothing, which VB's <> treats like an empty string, so nothing
        ' is done.
        chkStr = Request.Form("chk")

        Dim pmsUrl As String
        Dim data As String() = {}
        Dim strData As String = ""
        If chkStr <> "" Then


            strData = chkStr
            If strData.IndexOf(",") >= 0 Then
                Dim chkStrData() As String = strData.Split(",")
                For i As Integer = 0 To chkStrData.Length - 1
                    ' ReDim Preserve grows the array by one on each pass, so "12-3,15-3" ends as
                    ' {"12-3", "15-3"}.
                    ReDim Preserve data(data.Length)
                    data(data.Length - 1) = chkStrData(i)
                Next
            Else

                ReDim Preserve data(data.Length)
                data(data.Length - 1) = strData

            End If
        End If
        If data.Count > 0 Then


            ' The batch must load first, since AddRequestDocumentToBatch adds to docBatchData.
            If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

                If AddRequestDocumentToBatch(docBatchData, data, resultText) Then
                    pmsUrl = ""
                    pmsUrl = "Action=" & ActionForm.SearchRequestForAddtoBatch & Me.pms_url
                    ' The redirect reopens this page with Action 5 and the same document, so the
                    ' candidate list is searched again from the start.
                    Response.Redirect("SearchTranferOrRequestDocument.aspx?" & pmsUrl & "&RequestFormID=" & Server.UrlEncode(requestFormID) & "&DocumentID=" & QueryUrlValue("DocumentID") & "&DocumentShopID=" & QueryUrlValue("DocumentShopID"))

                Else

                    msgResponse.Text = resultText
                End If

            Else
                msgResponse.Text = resultText
            End If


        End If
    End Sub

    ''' <summary>
    ''' Collects the checked batches into two parallel arrays, with each ID and its shop ID at the
    ''' same index. It stores them in the Session and redirects to the transfer report page.
    ''' Example: "8-1,9-1" gives docIDs {8, 9} and ShopIDs {1, 1}.
    ''' </summary>
    Protected Sub DoPrintDocTransfer_ServerClick(sender As Object, e As EventArgs) Handles DoPrintDocTransfer.ServerClick
        Dim chkStr As String = ""
        chkStr = Request.Form("chk")
        Dim docIDs() As Integer = {}
        Dim ShopIDs() As Integer = {}
        Dim data As String() = {}
        Dim strData As String = ""
        ' The Session keys are cleared first, so a submit with nothing checked does not leave an
        ' earlier selection for the report. In that case no redirect happens.
        Session("docBatchId") = Nothing
        Session("docBatchShopId") = Nothing
        If chkStr <> "" Then


            strData = chkStr
            If strData.IndexOf(",") >= 0 Then
                Dim chkStrData() As String = strData.Split(",")
                For i As Integer = 0 To chkStrData.Length - 1
                    ReDim Preserve data(data.Length)
                    data(data.Length - 1) = chkStrData(i)
                    ' data grows in step with the loop, so data(i) is always the entry just added.
                    Dim Doc() As String = data(i).Split("-")


                    ReDim Preserve docIDs(docIDs.Length)
                    docIDs(docIDs.Length - 1) = CInt(Doc(0))



                    ReDim Preserve ShopIDs(ShopIDs.Length)
                    ShopIDs(ShopIDs.Length - 1) = CInt(Doc(1))

                Next
            Else

                ReDim Preserve data(data.Length)
                data(data.Length - 1) = strData

                Dim Doc2() As String = data(0).Split("-")


                ReDim Preserve docIDs(docIDs.Length)
                docIDs(docIDs.Length - 1) = CInt(Doc2(0))


                ReDim Preserve ShopIDs(ShopIDs.Length)
                ShopIDs(ShopIDs.Length - 1) = CInt(Doc2(1))

            End If

        End If
        If data.Count > 0 Then
            'send data
            Session("docBatchId") = docIDs
            Session("docBatchShopId") = ShopIDs
            ' "0=0" starts the query string, so pms_url, which begins with "&", can be appended
            ' directly.
            Response.Redirect("Report/CrDocRequestAndTransfer.aspx?0=0" & Me.pms_url)
        End If
    End Sub
End Class
