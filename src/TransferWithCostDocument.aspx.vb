Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports pRoMiSeLanguage
Imports ClsWebInventory

Partial Class Inventory_TransferWithCostDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared data-access helper and MySQL connection. Page_Load opens the connection, Page_Unload
    ''' closes it, and every helper call in between is passed these two objects.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    ''' <summary>
    ''' The one document object every handler works on. LoadNewDocument, CheckDocument and
    ''' CreateNewDocument fill it through objInv; ShowReport and DisableButton then read it to build
    ''' the page. A handler must load it before it renders or changes rows.
    ''' </summary>
    Dim docData As POSInventoryPOROModule.Document_Data
    Dim xUtilsFunc As New POSMySQL.POSControl.UtilityFunction
    Dim formatObject As New POSMySQL.POSControl.FormatClass
    ''' <summary>
    ''' Decimal zero, kept only so 0 can be formatted with the same CurrencyFormat and
    ''' MaterialQtyFormat strings as real values when input fields are reset.
    ''' </summary>
    Dim Zero As Decimal = 0
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Starts as the invariant culture, but Page_Load replaces it with en-US before any number is
    ''' formatted. That fixes the decimal separator no matter which language is selected.
    ''' </summary>
    Dim InvC As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Inventory the staff member works from, parsed from the InvenID query value. It also serves
    ''' as the fallback source inventory when ddlInv holds -1.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim ListLangData As New List(Of Language_Data)
    Dim pms_url As String = ""
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckMaterial As String = ""
    ''' <summary>
    ''' Defaults are overwritten in Page_Load from the DocumentTypeID and RequestDocumentTypeID
    ''' query values. Page_Load sends the user to logout if either value is missing or not numeric.
    ''' </summary>
    Dim DocumentTypeID As Integer = 46
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' 0 when InvenID is 1, otherwise 1. It is only passed on in pms_url so that pages opened from
    ''' here receive it.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Initialised True. Page_Load only runs the document actions, and btnSearchMaterial only opens
    ''' the material search, when this is True.
    ''' </summary>
    Dim checkConHQ As Boolean = True

    ''' <summary>
    ''' Property settings loaded in Page_Load. btnPrint reads its print setting to choose which
    ''' report page to open.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data

    ''' <summary>
    ''' Names the input the user just left. ShowReport and SetMaterialInControl use it to move focus
    ''' to the next field: Amount→price, Price→discount, Discount→discount type, isDiscount→VAT,
    ''' VAT→save button, Unit→discount. Initail means a plain render with no focus move.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

#Region "Page Event"

    ''' <summary>
    ''' Runs on every request. It checks sign-in, reads the required query values and builds objInv.
    ''' On the first request only, it fills the date lists, chooses what to show from the Action
    ''' value, and ends each path with the DisableButton + ShowReport pair.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated Then
            Documents.ClickOnceButton(Me.Page, btnSaveMaterial)
            objCnn = objDB.EstablishConnection

            ' LangID, StaffID, StaffRoleID, DocumentTypeID and RequestDocumentTypeID must each be
            ' present and numeric. Otherwise the user is sent to the logout page.
            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = Request.QueryString("LangID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = Request.QueryString("StaffID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = Request.QueryString("StaffRoleID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("DocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = Request.QueryString("DocumentTypeID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("RequestDocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
                RequestDocumentTypeID = Request.QueryString("RequestDocumentTypeID")
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' Query suffix appended to every self-redirect and popup URL, so the next request
            ' passes the same identity and type checks above. headHQOrBranch is added once it is
            ' known.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            Dim resultText = ""
            Dim CheckStaffInventory As New List(Of Shop_Data)
            ' Clears the current staff-access marker for this document type, then asks for the
            ' role's default inventory. The list filled by the second call is not read again on
            ' this page.
            Shops.ClearCurrentStaffAccessDocument(objDB, objCnn, 0, DocumentTypeID)
            Shops.InventoryDefault(objDB, objCnn, staffRoleID, CheckStaffInventory, resultText)

            ' InvenID must be numeric here. Unlike the other query values it is not validated
            ' above, and CInt would throw on text.
            InvId = CInt(Request.QueryString("InvenID"))

            If (Request.QueryString("InvenID") = 1) Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If

            ' Loaded on every request, postbacks included, because button handlers such as
            ' btnPrint read it.
            ReceiveSetting = Shops.GetPropertyValue(objDB, objCnn)

            pms_url &= "&headHQOrBranch=" & headHQOrBranch
            docData = New POSInventoryPOROModule.Document_Data

            ' Built only after staffID, InvId and langID are parsed, since the module takes them
            ' in its constructor. All document and permission calls below go through it.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            ' Must run before DisableButton: it fills msgSave, msgApprove, msgCancel and
            ' msgDelete, which become the confirm texts on the header buttons.
            SetLanguage()
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            InvC = CultureInfo.CreateSpecificCulture("en-US")

            If Not Page.IsPostBack Then
                ' Passing the current year, month and day makes each document-date list hold only
                ' that one entry. ShowReport later refills them from the loaded document's date.
                ShowYear(Now.Year)
                RdoDocs_DdlYear.SelectedValue = Now.Year
                ShowDueYear()
                ' The due-date lists get their full range, and -1 is selected as "no due date".
                ' ShowReport and btnSave both test for -1.
                RdoDues_DdlYear.SelectedValue = -1

                ShowMonth(Now.Month)
                RdoDocs_DdlMonth.SelectedValue = Now.Month
                ShowDueMonth()
                RdoDues_DdlMonth.SelectedValue = -1

                ShowDay(Now.Day)
                RdoDocs_DdlDay.SelectedValue = Now.Day
                ShowDueDay()
                RdoDues_DdlDay.SelectedValue = -1

                If (InvId = 1) Then
                    ShopInfo(0)
                Else
                    ShopInfo(InvId)
                End If

                ddlInv.SelectedValue = InvId
                ' Destination inventories depend on the source, so they are listed only after
                ' ddlInv has its selection.
                ToShopInfo(0, ddlInv.SelectedValue)

                If (checkConHQ) Then

                    If Request.QueryString("Action") IsNot Nothing Then
                        If IsNumeric(Request.QueryString("Action")) Then
                            ' Action 1 opens an existing document when DocumentID is above 0.
                            ' Otherwise, or if loading fails, CheckDocument looks up the staff
                            ' member's working document instead.
                            If Request.QueryString("Action") = 1 Then
                                If CDbl(Request.QueryString("DocumentID")) > 0 Then
                                    '-- ทำการเปิดเอกสารใบสั่งขายเดิม
                                    If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

                                        DisableButton(docData)
                                        ShowReport(docData, FocusControl.Initail)

                                    Else
                                        ' Fallback used throughout this file: find the staff
                                        ' member's working document, then set the buttons and draw
                                        ' the page from whatever docData now holds.
                                        Dim foundDocument = False
                                        CheckDocument(staffID, resultText, foundDocument, docData)
                                        DisableButton(docData)
                                        ShowReport(docData, FocusControl.Initail)
                                    End If
                                Else
                                    Dim foundDocument = False
                                    CheckDocument(staffID, resultText, foundDocument, docData)
                                    DisableButton(docData)
                                    ShowReport(docData, FocusControl.Initail)
                                End If

                            ElseIf Request.QueryString("Action") = 2 Then
                                ' Action 2 is the normal editing view and the target of most
                                ' redirects. Without ModeEdit the cursor goes to the material code
                                ' box so the next row can be typed.
                                If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
                                    DisableButton(docData)
                                    ShowReport(docData, FocusControl.Initail)

                                    If Request.QueryString("ModeEdit") IsNot Nothing Then

                                        '' ในกรณีที่กำลังแก้ไขวัตถุดิบในเอกสาร ให้ focus ไปที่ราคาและส่วนลด

                                    Else
                                        '' ในกรณีที่ไม่ได้แก้ไขวัตถุดิบในเอกสาร และเปลี่ยน มูลค่า VAT ให้ focus เอาไว้หลังออกจาก รหัสสินค้า
                                        txtCode.Focus()
                                    End If
                                Else

                                    msgResponse.Text = resultText

                                    Dim foundDocument = False
                                    CheckDocument(staffID, resultText, foundDocument, docData)
                                    DisableButton(docData)
                                    ShowReport(docData, FocusControl.Initail)

                                End If

                            ElseIf Request.QueryString("Action") = 3 Then

                                '' กรณี แก้ไขขวัตถุใบเอกสาร 
                                If (Request.QueryString("ModeEdit") IsNot Nothing) Then
                                    ' Action 3 edits one row and needs ModeEdit. The old-document
                                    ' IDs are passed as 0, so only the current document is loaded.
                                    If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), 0, 0, resultText) Then

                                        DisableButton(docData)
                                        ShowReport(docData, FocusControl.Initail)
                                    Else


                                        msgResponse.Text = resultText
                                        Dim foundDocument = False
                                        CheckDocument(staffID, resultText, foundDocument, docData)
                                        DisableButton(docData)
                                        ShowReport(docData, FocusControl.Initail)

                                    End If
                                End If

                            ElseIf Request.QueryString("Action") = 4 Then
                                '' สร้าง New Document จาก Request และ PO Document
                                If CreateNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentStatus")), CInt(Request.QueryString("RefDocumentShopID")), resultText) Then
                                    ' Action 4 builds a transfer from a request document chosen in
                                    ' the search popup. Success redirects to Action=2 with the new
                                    ' IDs stored in the hidden fields; failure redirects to
                                    ' Action=1.
                                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                Else
                                    msgResponse.Text = resultText
                                    Dim foundDocument = False
                                    CheckDocument(staffID, resultText, foundDocument, docData)
                                    DisableButton(docData)
                                    ShowReport(docData, FocusControl.Initail)
                                    Response.Redirect("TransferWithCostDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                                End If

                            End If
                        End If
                    Else
                        ' With no Action at all, the page shows whatever working document the
                        ' staff member already has, or the empty state.
                        Dim foundDocument = False
                        CheckDocument(staffID, resultText, foundDocument, docData)
                        DisableButton(docData)
                        ShowReport(docData, FocusControl.Initail)
                    End If

                End If

            End If
        Else
            Response.Redirect("../logout.aspx")
        End If
    End Sub
#End Region

    Sub SetLanguage()
        Try
            ' The language file is read from the Resources folder under the application's physical
            ' path.
            Dim lang_file = "Language02.xml"
            Dim lang_path As String = Request.PhysicalApplicationPath

            lang_path = lang_path & "\Resources\"
            lang_path = lang_path & lang_file

            '' Header Panel
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, langID, lang_path)

            ' Entries are read by position, so each index must match the order of entries in that
            ' section of the language file. If the list is shorter, the exception is swallowed
            ' below and the remaining controls keep their markup text.
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnSaveMaterial.InnerText = ListLangData(6).Lang
            btnCancelMaterial.InnerText = ListLangData(7).Lang
            btnDelete.InnerText = ListLangData(8).Lang
            btnSearchRequestDocument.InnerText = ListLangData(9).Lang

            '' Panel1
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, langID, lang_path)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            ' Index 10 is used here, and entries 8 and 9 of this section are skipped, so label lt
            ' depends on that exact position.
            lt.Text = ListLangData(10).Lang

            '' Panel2

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 3, -1, langID, lang_path)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(6).Lang
            lh5.Text = ListLangData(7).Lang
            lh6.Text = ListLangData(8).Lang
            lh7.Text = ListLangData(9).Lang
            lh8.Text = ListLangData(10).Lang

            ' This header text does not come from the language file. langID 1 gets English text
            ' and every other language gets the Thai text.
            If langID = 1 Then
                lh99.Text = "Stock"
            Else
                lh99.Text = "สต๊อก"
            End If


            '' Footer Panel

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10003, 4, -1, langID, lang_path)

            ' The footer labels come from group 10003, not 10004, section 4.
            lf1.Text = ListLangData(0).Lang
            lf2.Text = ListLangData(1).Lang
            lf3.Text = ListLangData(2).Lang
            lf4.Text = ListLangData(3).Lang
            lf5.Text = ListLangData(4).Lang

            '' Alert Message 
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 5, -1, langID, lang_path)

            ' These strings are used later: the first four become confirm() texts in
            ' DisableButton, and msgCheckMaterial is shown by btnAppove when the document has no
            ' rows.
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckMaterial = ListLangData(5).Lang

        Catch ex As Exception

        End Try
    End Sub

#Region "Document Methods"
    ''' <summary>
    ''' Draws the whole document from objDocData: header fields, button visibility, the rows table
    ''' split around the row being edited, totals, the staff footer, and the edit-row inputs.
    ''' actionBy decides whether edit values are recomputed from the text boxes and where focus
    ''' goes.
    ''' </summary>
    Sub ShowReport(objDocData As POSInventoryPOROModule.Document_Data, actionBy As FocusControl)

        Dim result_txt = ""
        Dim editIndex As Integer = 0

        Dim selDocDetailID As Integer = 0
        Dim isEditMaterial As Boolean = False

        Dim DocDetailIndexDB As Integer = 0

        Dim selMaterialCode As String = ""
        Dim selUnitID As Integer = 0
        Dim selAmount As Decimal = 0
        Dim selVatType As Integer = 0
        Dim selPrice As Decimal = 0
        Dim selNetPrice As Decimal = 0
        Dim selDiscount As Decimal = 0

        Dim selIsDiscount As Boolean = False

        Dim MaterialDetailList As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        Dim NoEditAmountByShop As Integer = 0


        ''--- แสดงสถานะเอกสาร ----
        If objDocData.DocumentStatus = -1 Then
            ' Status -1 means no document is loaded and shows a dash. Any other status is matched
            ' against the language-specific status list, and the label keeps its previous text if
            ' no entry matches.
            lbDocumentStatus.Text = "-"
        Else
            ' The status list is looked up per language, so the label text follows langID.
            Dim ListStatus As List(Of ClsWebInventory.ListItem_Data)
            ListStatus = Documents.Status(langID)
            If ListStatus.Count > 0 Then
                For i = 0 To ListStatus.Count - 1
                    If ListStatus(i).Value = objDocData.DocumentStatus Then
                        lbDocumentStatus.Text = ListStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If

        ' For a document that exists with status above 0, the date lists are rebuilt to hold only
        ' the document's own year, month and day. This locks the date to the stored value.
        If objDocData.DocumentStatus > 0 Then
            '' สาขาที่เปิดเอกสาร
            ShopInfo(objDocData.DocumentShopID)

            '' ปี เดือน วัน ของเอกสาร 
            ShowYear(objDocData.DocumentDate.Year)
            ShowMonth(objDocData.DocumentDate.Month)
            ShowDay(objDocData.DocumentDate.Day)

            '' เลือก inventory
            ddlInv.SelectedValue = objDocData.DocumentInventoryID
            ddlToInv.SelectedValue = objDocData.DocumentToInventoryID
        Else
            ' The inventories are selected only when both lists have items. Assigning a
            ' SelectedValue that is not in a list raises an exception in ASP.NET.
            If ddlInv.Items.Count > 0 And ddlToInv.Items.Count > 0 Then
                '' เลือก inventory
                ddlInv.SelectedValue = objDocData.DocumentInventoryID
                ddlToInv.SelectedValue = objDocData.DocumentToInventoryID
            End If
        End If

        '' ชื่อเอกสาร
        lbDocumentName.Text = objDocData.DocumentTypeName

        '' เลขที่เอกสาร
        lbDocumentNumber.Text = objDocData.DocumentNumber


        '' วันที่เอกสาร
        If objDocData.DocumentDate = Nothing Then
            ' An unset document date equals Date's default value (Nothing), so today's date is
            ' shown instead.
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.DocumentDate.Year
        End If

        '' ใบส่งของหรือใบอ้างอิง
        txtInvoice.Text = objDocData.DocumentRefNumber

        '' หมายเหตุ
        txtNote.Text = objDocData.DocumentNote

        '' วันที่ครบกำหนด

        If objDocData.DueDate = Nothing Then
            ' An unset due date selects -1 in all three lists, which btnSave reads as "no due
            ' date".
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.DueDate.Year
        End If
        '' ----------------------------
        '' ----  button Delete Edit
        '' ----------------------------
        If Not Request.QueryString("Action") Is Nothing Then
            ' Action 2 is add mode (delete visible); Action 3 is row-edit mode, where delete is
            ' hidden and cancel-edit is shown. Any other Action is treated like add mode.
            If Request.QueryString("Action") = 2 Then
                ''กรณีปกติ
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                ''กรณีเเก้ไข
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else

                ''กรณีปกติ
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If
        ' When the document type only allows the amount to be edited (property value 1), the price
        ' and VAT inputs are disabled.
        If objDocData.DocumentStatus >= 0 Then
            NoEditAmountByShop = objDocData.DocumentTypeProperty.CanEditDocDetailOnlyAmount
        End If

        If NoEditAmountByShop = 1 Then
            txtPricePerUnit.Enabled = False
            ddlVAT.Enabled = False
        End If

        ' Header "select all" checkbox. The row checkboxes use class chks_12 and name "chk", and
        ' btnDelete reads that name from the posted form.
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"

        Dim DocDetailHead As New StringBuilder
        Dim DocDetailTmp As New StringBuilder
        Dim ft As New StringBuilder

        ' Delete is enabled only when the document has at least one row.
        If objDocData.DocDetailList.Count > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If

        ' Picks which row, if any, is being edited. Returning from the material search with an
        ' Initail render selects nothing (-1). Otherwise ModeEdit takes the DocDetailID from the
        ' query. When no ID matches, every row goes into the first table part.
        If objDocData.DocDetailList.Count > 0 Then
            If Request.QueryString("selMaterial") IsNot Nothing Then

                Select Case actionBy
                    Case FocusControl.Initail
                        selDocDetailID = -1
                    Case Else
                        If Request.QueryString("ModeEdit") IsNot Nothing Then
                            selDocDetailID = CInt(Request.QueryString("DocDetailID"))
                        End If
                End Select


            ElseIf Request.QueryString("ModeEdit") IsNot Nothing Then
                selDocDetailID = CInt(Request.QueryString("DocDetailID"))

            End If


            ' Each row is rendered into one of two builders. Rows before the edited row go to
            ' DocDetailHead (tr1) and rows after it go to DocDetailTmp (tr2); the edited row
            ' itself is not rendered. Example with five rows, editing the third: rows 1–2 go to
            ' tr1, row 3 fills the edit inputs, rows 4–5 go to tr2.
            For i = 0 To objDocData.DocDetailList.Count - 1
                If selDocDetailID = objDocData.DocDetailList(i).DocDetailID Then
                    isEditMaterial = True
                    selMaterialCode = objDocData.DocDetailList(i).MaterialCode
                    selUnitID = objDocData.DocDetailList(i).UnitID
                    selVatType = objDocData.DocDetailList(i).MaterialVATType

                    '' แก้ไขเพิ่มเติม แก้จำนวน ต่อ หน่วย
                    selAmount = objDocData.DocDetailList(i).Amount
                    selPrice = objDocData.DocDetailList(i).PricePerUnit


                    ' The discount type follows whichever field is set. A positive amount discount
                    ' selects type 1 (amount). Otherwise a positive percent selects type 2 and
                    ' marks the discount as a percentage. Amount wins if both are set.
                    If objDocData.DocDetailList(i).DiscountAmount > 0 Then
                        selDiscount = objDocData.DocDetailList(i).DiscountAmount
                        '' Discount Baht
                        ddlDiscount.SelectedValue = 1
                    ElseIf objDocData.DocDetailList(i).DiscountPercent > 0 Then
                        selDiscount = objDocData.DocDetailList(i).DiscountPercent
                        '' Discount %
                        ddlDiscount.SelectedValue = 2
                        selIsDiscount = True
                    End If

                    selNetPrice = objDocData.DocDetailList(i).MaterialNetPrice

                    ' Setting -1 marks that the edited row has been passed, so all later rows go
                    ' to DocDetailTmp. hdfIndexList keeps the row's list position for
                    ' UpdateMaterialInDocDetial.
                    DocDetailIndexDB = -1
                    hdfIndexList.Value = i
                Else


                    '' DocDetailIndexDB -1 means the edited row has been passed


                    If DocDetailIndexDB > -1 Then

                        ' editIndex alternates the row1 and row0 classes and is shared by both
                        ' builders, so striping continues across the edit row.
                        If editIndex = 0 Then
                            DocDetailHead.Append("<tr class=""row1"">")
                            editIndex = 1
                        Else
                            DocDetailHead.Append("<tr class=""row0"">")
                            editIndex = 0
                        End If

                        ' The number shown is the list position plus one, so numbering skips the
                        ' edited row. Example: editing row 3 shows 1, 2, 4, 5.
                        DocDetailHead.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        DocDetailHead.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & CStr(i) & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList(i).DocDetailID & """></td>")

                        ' Only a status-1 document makes material codes into links that reopen the
                        ' page in Action 3 edit mode for that row.
                        If objDocData.DocumentStatus = 1 Then
                            DocDetailHead.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & objDocData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            DocDetailHead.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialCode & "</td>")
                        End If


                        DocDetailHead.Append(" <td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialName & "</td>")

                        DocDetailHead.Append("<td>" & objDocData.DocDetailList(i).ExtraText1 & "</td>")

                        DocDetailHead.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        DocDetailHead.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).UnitName & "</td>")
                        DocDetailHead.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        DocDetailHead.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")

                        ' VAT type codes are shown as letters: 0→N, 1→E, 2→V. Any other code adds
                        ' no cell.
                        Select Case objDocData.DocDetailList(i).MaterialVATType
                            Case 0
                                DocDetailHead.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                DocDetailHead.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                DocDetailHead.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        ' For VAT type 2 the total column shows net price plus VAT, for example
                        ' 100.00 + 7.00 shows 107.00. Other types show the net price alone.
                        If objDocData.DocDetailList(i).MaterialVATType = 2 Then
                            DocDetailHead.Append("<td style=""text-align:right;"">" & Decimal.Add(objDocData.DocDetailList(i).MaterialVAT, objDocData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            DocDetailHead.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        DocDetailHead.Append("<td>")
                        DocDetailHead.Append("</td>")
                        DocDetailHead.Append("</tr>")

                    Else
                        ' Same cells as the branch above, written to the part of the table after
                        ' the edited row.
                        If editIndex = 0 Then
                            DocDetailTmp.Append("<tr class=""row1"">")
                            editIndex = 1
                        Else
                            DocDetailTmp.Append("<tr class=""row0"">")
                            editIndex = 0
                        End If


                        DocDetailTmp.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                        DocDetailTmp.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & CStr(i) & """ class=""chks_12"" name=""chk"" value=""" & objDocData.DocDetailList(i).DocDetailID & """></td>")
                        If objDocData.DocumentStatus = 1 Then
                            DocDetailTmp.Append("<td style=""text-align:left;""><a href=""TransferWithCostDocument.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.DocDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & """>" & objDocData.DocDetailList(i).MaterialCode & "</a></td>")
                        Else
                            DocDetailTmp.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialCode & "</td>")
                        End If

                        DocDetailTmp.Append(" <td style=""text-align:left;"">" & objDocData.DocDetailList(i).MaterialName & "</td>")

                        DocDetailTmp.Append("<td>" & objDocData.DocDetailList(i).ExtraText1 & "</td>")

                        DocDetailTmp.Append("<td style=""text-align:center;"">" & objDocData.DocDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        DocDetailTmp.Append("<td style=""text-align:left;"">" & objDocData.DocDetailList(i).UnitName & "</td>")
                        DocDetailTmp.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        DocDetailTmp.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).MaterialDiscount.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Select Case objDocData.DocDetailList(i).MaterialVATType
                            Case 0
                                DocDetailTmp.Append("<td style=""text-align:center;"">N</td>")
                            Case 1
                                DocDetailTmp.Append("<td style=""text-align:center;"">E</td>")
                            Case 2
                                DocDetailTmp.Append("<td style=""text-align:center;"">V</td>")
                        End Select
                        If objDocData.DocDetailList(i).MaterialVATType = 2 Then
                            DocDetailTmp.Append("<td style=""text-align:right;"">" & Decimal.Add(objDocData.DocDetailList(i).MaterialVAT, objDocData.DocDetailList(i).MaterialNetPrice).ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        Else
                            DocDetailTmp.Append("<td style=""text-align:right;"">" & objDocData.DocDetailList(i).MaterialNetPrice.ToString(formatObject.CurrencyFormat, InvC) & "</td>")
                        End If
                        DocDetailTmp.Append("<td>")
                        DocDetailTmp.Append("</td>")
                        DocDetailTmp.Append("</tr>")

                    End If

                End If
            Next
        End If


        ' Document totals are shown only for status 1 and above. Otherwise the summary labels keep
        ' their markup values.
        If objDocData.DocumentStatus >= 1 Then

            lbSubTotal.Text = objDocData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = objDocData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = objDocData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = objDocData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)
            lbGrandTotal.Text = objDocData.DocSummary.GrandTotal.ToString(formatObject.CurrencyFormat, InvC)

        End If
        ''-- แสดงข้อมูลผู้ทำราการต่าง ๆ ในเอกสาร
        ft.Append("<tfoot>")
        ft.Append("<tr style=""height:25px;"">")
        ft.Append("<td colspan=""12"">")
        ft.Append("<div class=""pagination"">")
        ' Each audit name appears only when its staff ID is above 0. StaffInfo returns an empty
        ' name when the lookup fails.
        If objDocData.InsertStaffID > 0 Then
            ft.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(objDocData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.UpdateStaffID > 0 Then
            ft.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(objDocData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.ApproveDocStaffID > 0 Then
            ft.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(objDocData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.CancelStaffID > 0 Then
            ft.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(objDocData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If
        ft.Append("</div>")
        ft.Append("</td>")
        ft.Append("</tr>")
        ft.Append("</tfoot>")

        ' This reads the page-level docData, not the objDocData parameter. The row-entry line
        ' stays visible only while that document has status 1.
        If docData.DocumentStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If

        ' The two parts are written to separate literals, so the edit-row markup in the page sits
        ' between the rows before and after the edited one.
        tr1.Text = DocDetailHead.ToString

        tr2.Text = DocDetailTmp.ToString

        Me.ft.Text = ft.ToString

        If isEditMaterial Then

            ' The edited row's material is looked up again by code. The inputs are filled only if
            ' the code still resolves to a material.
            MaterialDetailList = SearchMaterialByCodeAndName(docData, selMaterialCode, result_txt)
            If MaterialDetailList.Count > 0 Then
                btnSaveMaterial.Disabled = False
                txtCode.Text = selMaterialCode

                '' แก้ไขเพิ่มเติม แก้จำนวน ต่อ หน่วย
                txtAmount.Text = selAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = MaterialDetailList(0).MaterialName
                lbMaterialName.ForeColor = Drawing.Color.Black
                ' UnitName, called next, rebuilds the unit list with the row's unit selected and
                ' writes that unit's default price into txtPricePerUnit. This is why the discount
                ' text is set again after it.
                txtDiscount.Text = selDiscount.ToString(formatObject.CurrencyFormat, InvC)
                '' เรียกชื่อหน่วย จัดตั้งราคา เซ็ตค่าหน่วย ให้กับ form ใน materialcode
                UnitName(docData, FocusControl.Price, selDocDetailID, MaterialDetailList(0).MaterialID, selUnitID, CInt(Request.QueryString("DocumentShopID")))
                txtDiscount.Text = selDiscount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = selVatType

                ' After a change to amount, price, discount or VAT, the price comes from
                ' txtPricePerUnit as UnitName left it. On an initial render the row's stored price
                ' is put back. Either way the line total is recalculated.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        selPrice = CDec(txtPricePerUnit.Text)
                        selNetPrice = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, selDiscount, selIsDiscount, selVatType)
                    Case Else
                        txtPricePerUnit.Text = selPrice
                        selNetPrice = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, selDiscount, selIsDiscount, selVatType)
                End Select
                lbTotal.Text = selNetPrice.ToString(formatObject.CurrencyFormat, InvC)
            End If

            ' Moves focus to the next input after the one named by actionBy. VAT goes to the save
            ' button in both Action 2 and Action 3.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Request.QueryString("Action") IsNot Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            ''กรณีปกติ
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            ''กรณีเเก้ไข
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select


        Else


            ' Coming back from the material search popup, which passes selMaterial and
            ' MaterialCode, the entry line is filled with that material, its default amount, zero
            ' discount and its tax type.
            If Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then

                '' กลับจาก หน้าค้นหาวัตถุดิบ
                MaterialDetailList = SearchMaterialByCodeAndName(docData, Request.QueryString("MaterialCode"), result_txt)

                ' A unit ID of -1 makes UnitName select the material's default unit and its
                ' default price. That price feeds the line total below.
                If MaterialDetailList.Count > 0 Then
                    btnSaveMaterial.Disabled = False

                    '' เลือกวัตถุดิบ

                    txtCode.Text = Request.QueryString("MaterialCode")

                    lbMaterialName.Text = MaterialDetailList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black

                    '' จำนวน

                    txtAmount.Text = MaterialDetailList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)

                    '' ส่วนลด
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    '' หน่วย คำนวณราคาต่อหน่วย
                    ddlVAT.SelectedValue = MaterialDetailList(0).MaterialTaxType

                    '' เรียกชื่อหน่วย จัดตั้งราคา เซ็ตค่าหน่วย ให้กับ form ใน materialcode
                    UnitName(docData, FocusControl.Code, selDocDetailID, MaterialDetailList(0).MaterialID, -1, CInt(Request.QueryString("DocumentShopID")))

                    '' เรียกราคา สต็อค จำนวน ล่าสุด แล้ว ตรวจสอบ กรณีใส่จำนวนสินค้าเกิน update มูลค่าสินค้า

                    If IsNumeric(txtAmount.Text) Then
                        selAmount = CDec(txtAmount.Text)
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        selDiscount = CDec(txtDiscount.Text)
                    End If

                    selNetPrice = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, selDiscount, selIsDiscount, MaterialDetailList(0).MaterialTaxType)

                    lbTotal.Text = selNetPrice.ToString(formatObject.CurrencyFormat, InvC)


                Else
                    ' An unknown code disables save, marks the name "No Data" in red, clears the
                    ' unit list to its "--" entry and zeroes amount, discount and price.
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red

                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    UnitName(docData, FocusControl.Code, -1, 0, -1, CInt(Request.QueryString("DocumentShopID")))

                    lbTotal.Text = ""

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If


            Else

                ' Without an edited row or a search return, the only work left is moving focus.
                Select Case actionBy
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Request.QueryString("Action") IsNot Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                ''กรณีปกติ
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                ''กรณีเเก้ไข
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select

            End If


        End If
    End Sub

    ''' <summary>
    ''' With 0 the list gets every year the helper offers. Any other value adds only that year,
    ''' which fixes the document date to it. If the year is not offered, the list ends up empty.
    ''' </summary>
    Sub ShowYear(selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()

        Dim listYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        Dim li As ListItem
        If listYear.Count > 0 Then
            If selYear = 0 Then
                For i As Integer = 0 To listYear.Count - 1
                    li = New ListItem()
                    li.Text = listYear(i).Text
                    li.Value = listYear(i).Value
                    RdoDocs_DdlYear.Items.Add(li)
                Next
            Else
                ' Stops at the first match, so the list holds at most one year.
                For i As Integer = 0 To listYear.Count - 1
                    If selYear = listYear(i).Value Then
                        li = New ListItem()
                        li.Text = listYear(i).Text
                        li.Value = listYear(i).Value
                        RdoDocs_DdlYear.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The due-date lists always get the full range, unlike the document-date lists, which can be
    ''' narrowed to one value.
    ''' </summary>
    Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()

        Dim listYear As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Year(langID, 3)
        Dim li As ListItem
        If listYear.Count > 0 Then
            For i As Integer = 0 To listYear.Count - 1
                li = New ListItem()
                li.Text = listYear(i).Text
                li.Value = listYear(i).Value
                RdoDues_DdlYear.Items.Add(li)
            Next
        End If
    End Sub

    Sub ShowMonth(selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()

        Dim listMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        Dim li As ListItem
        If listMonth.Count > 0 Then
            If selMonth = 0 Then

                For i As Integer = 0 To listMonth.Count - 1
                    li = New ListItem()
                    li.Text = listMonth(i).Text
                    li.Value = listMonth(i).Value
                    RdoDocs_DdlMonth.Items.Add(li)
                Next
            Else
                For i As Integer = 0 To listMonth.Count - 1
                    If selMonth = listMonth(i).Value Then

                        li = New ListItem()
                        li.Text = listMonth(i).Text
                        li.Value = listMonth(i).Value
                        RdoDocs_DdlMonth.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()

        Dim listMonth As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Month(langID)
        Dim li As ListItem
        If listMonth.Count > 0 Then
            For i As Integer = 0 To listMonth.Count - 1
                li = New ListItem()
                li.Text = listMonth(i).Text
                li.Value = listMonth(i).Value
                RdoDues_DdlMonth.Items.Add(li)
            Next
        End If
    End Sub

    Sub ShowDay(selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()

        Dim listDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        Dim li As ListItem

        If listDay.Count > 0 Then
            If selDay = 0 Then

                For i As Integer = 0 To listDay.Count - 1
                    li = New ListItem()
                    li.Text = listDay(i).Text
                    li.Value = listDay(i).Value
                    RdoDocs_DdlDay.Items.Add(li)
                Next
            Else
                For i As Integer = 0 To listDay.Count - 1
                    If selDay = listDay(i).Value Then
                        li = New ListItem()
                        li.Text = listDay(i).Text
                        li.Value = listDay(i).Value
                        RdoDocs_DdlDay.Items.Add(li)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()

        Dim listDay As List(Of DropDownListDate_Data) = Shops.DropDownListDate.Day(langID)
        Dim li As ListItem

        If listDay.Count > 0 Then
            For i As Integer = 0 To listDay.Count - 1
                li = New ListItem()
                li.Text = listDay(i).Text
                li.Value = listDay(i).Value
                RdoDues_DdlDay.Items.Add(li)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the source-inventory list with the inventories this role can use for this document
    ''' type. If there are none, it falls back to the product levels from Shops.GetInventoryView. It
    ''' then selects InvId.
    ''' </summary>
    Sub ShopInfo(selShop As Integer)
        Dim listShop As New List(Of Shop_Data)
        Dim listInv As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim resultText = ""
        objInv.ListInventoryName(staffRoleID, DocumentTypeID, listInv, resultText)

        If listInv.Count > 0 Then
            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To listInv.Count - 1
                    ddlInv.Items.Insert(i, listInv(i).InventoryName)
                    ddlInv.Items(i).Value = listInv(i).InventoryID
                Next
            End If
        Else
            ' The fallback list uses product-level IDs and names as item values and texts.
            listShop = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)

            ddlInv.Items.Clear()
            If ddlInv.Items.Count = 0 Then
                For i = 0 To listShop.Count - 1
                    ddlInv.Items.Insert(i, listShop(i).ProductLevelName)
                    ddlInv.Items(i).Value = listShop(i).ProductLevelID
                Next
            End If

        End If

        If ddlInv.Items.Count > 0 Then
            ddlInv.SelectedValue = InvId
        End If

    End Sub

    ''' <summary>
    ''' Fills the destination list with the inventories allowed for the inventory selected in
    ''' ddlInv. If there are none, it falls back to Shops.GetToInventoryView for fromInvID.
    ''' </summary>
    Sub ToShopInfo(selShop As Integer, fromInvID As Integer)
        Dim listShop As New List(Of Shop_Data)
        Dim listInv As New List(Of POSInventoryPOROModule.ListInventory_Data)
        Dim resultText = ""
        objInv.ListInventoryViewForSelectInventory(ddlInv.SelectedValue, DocumentTypeID, listInv, resultText)

        If listInv.Count > 0 Then
            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To listInv.Count - 1
                    ddlToInv.Items.Insert(i, listInv(i).InventoryName)
                    ddlToInv.Items(i).Value = listInv(i).InventoryID
                Next
            End If
        Else
            listShop = Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)

            ddlToInv.Items.Clear()
            If ddlToInv.Items.Count = 0 Then
                For i = 0 To listShop.Count - 1
                    ddlToInv.Items.Insert(i, listShop(i).ProductLevelName)
                    ddlToInv.Items(i).Value = listShop(i).ProductLevelID
                Next
            End If

        End If

        If ddlToInv.Items.Count > 0 Then
            ' Tries to select inventory 1. If 1 is not in the list, the exception is ignored and
            ' the current selection stays.
            Try
                ddlToInv.SelectedValue = 1
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Sets the confirm dialogs and the enabled and shown state of the header buttons from the
    ''' document status. It must run after SetLanguage for the confirm texts. Statuses not listed
    ''' below leave the markup defaults.
    ''' </summary>
    Sub DisableButton(docData As POSInventoryPOROModule.Document_Data)
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"

        Select Case docData.DocumentStatus
            ' Status 0 offers only Save and Cancel. Create, search, approve and print are disabled
            ' and create, search, approve and print are hidden.
            Case 0
                btnCreateDocument.Disabled = True
                btnSearchRequestDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

            ' -1 means no document. Create depends on the staff permission; search stays
            ' available. The header inputs are locked, and the source inventory list is reloaded
            ' and selected as InvId.
            Case -1
                If objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If

                btnSearchRequestDocument.Disabled = False
                btnSeachDocument.Disabled = False

                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True

                ShopInfo(InvId)
                ddlInv.Enabled = False
                ddlToInv.Enabled = False

                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False

                '' ใบส่งของหรือใบอ้างอิง
                txtInvoice.ReadOnly = True

                '' หมายเหตุ
                txtNote.ReadOnly = True

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

            ' Status 1 is the editable state. Approve and Cancel depend on the staff member's
            ' permissions, and Print is shown.
            Case 1
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False

                btnSearchRequestDocument.Disabled = False
                btnSave.Disabled = False

                If objInv.StaffCanApproveDocument Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If

                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                btnPrint.Disabled = False

                btnPrint.Style.Add("display", "")

            ' For statuses 2, 3, 4 and 99, Save and Approve are disabled and hidden, while Create,
            ' search, Cancel and Print stay enabled.
            Case 2, 3, 4, 99
                btnCreateDocument.Disabled = False
                btnSearchRequestDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")

        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the unit list for a material, picks a unit (selUnitID, or the material's default
    ''' unit when -1), shows that unit's stock and price, and stores the material, unit and row IDs
    ''' in hidden fields for later postbacks.
    ''' </summary>
    Sub UnitName(docData As POSInventoryPOROModule.Document_Data, actionby As FocusControl, editDocDetailID As Integer, materialID As Integer, selUnitID As Integer, ShopID As Integer)
        ''--------------------------------------------
        '' ชื่อหน่วยขนาดย่อย
        ''  Detail
        Dim stockOnHand As Decimal = 0
        Dim selectedUnitStockOnHand As Decimal = 0
        Dim stockFilter As String = ""
        Dim selectUnitID As Integer = 0
        Dim selPricePerUnit As Decimal = 0


        Dim listMaterialUnit As New List(Of POSInventoryPOROModule.MaterialUnitForDocDetail_Data)
        Dim UnitNameSmall = ""

        ' ''Bind ชื่อหน่วย
        ddlUnit.Items.Clear()
        selectUnitID = 0
        selPricePerUnit = 0

        ''เรียกวันที่ ปัจจุบัน
        Dim dtMaterialStockInCurrent As New DataTable
        Dim FirstDayMonth As Date
        Dim YesterDay As Date

        ' The stock query covers the first day of the current month through today's date. The
        ' variable named YesterDay holds today's date.
        FirstDayMonth = DateSerial(Date.Now.Year, Date.Now.Month, 1)
        YesterDay = DateSerial(Date.Now.Year, Date.Now.Month, Date.Now.Day)

        ' Returns a table of current stock rows with productid and qty columns for this shop and
        ' material.
        dtMaterialStockInCurrent = Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, FirstDayMonth, YesterDay, docData.DocumentShopID, materialID)

        '' ตั้งค่าเริ่มต้น stockOnHand เท่ากับ 0
        stockFilter = ""
        selectedUnitStockOnHand = 0
        stockOnHand = 0
        UnitNameSmall = ""

        ' Takes qty from the first row whose productid matches. Stock stays 0 when no row is
        ' found.
        stockFilter = "productid=" & materialID
        Dim foundRows As System.Data.DataRow() = dtMaterialStockInCurrent.Select(stockFilter)
        If foundRows.GetUpperBound(0) >= 0 Then
            stockOnHand = foundRows(0).Item("qty")
        End If

        ' Unit options for adding or updating a row. editDocDetailID is -1 when a new row is being
        ' added.
        listMaterialUnit = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)

        If listMaterialUnit.Count > 0 Then
            Dim li As ListItem
            For i = 0 To listMaterialUnit.Count - 1
                li = New ListItem()
                li.Text = listMaterialUnit(i).UnitLargeName
                li.Value = listMaterialUnit(i).UnitLargeID
                ddlUnit.Items.Add(li)
                ' A unit ID above -1 selects that exact unit; -1 selects the entry flagged
                ' IsDefault. If several entries match, the last one wins because the loop does not
                ' stop early.
                If selUnitID > -1 Then
                    If listMaterialUnit(i).UnitLargeID = selUnitID Then

                        selectUnitID = listMaterialUnit(i).UnitLargeID
                        selPricePerUnit = listMaterialUnit(i).DefaultPrice
                        ' Converts stock into the chosen unit as qty × UnitLargeRatio ÷
                        ' UnitSmallRatio. Example: qty 24 with ratios 1 and 12 gives 2.
                        selectedUnitStockOnHand = (stockOnHand * listMaterialUnit(i).UnitLargeRatio) / listMaterialUnit(i).UnitSmallRatio
                        UnitNameSmall = "<span style=""color:blue;"">" & selectedUnitStockOnHand.ToString(formatObject.MaterialQtyFormat, InvC) & " " & listMaterialUnit(i).UnitLargeName & "</span>"
                        ' btnSaveMaterial compares the typed amount with this value. It is only
                        ' overwritten when a unit matches, so a previous value remains otherwise.
                        hdfStockOnHand.Value = selectedUnitStockOnHand.ToString(formatObject.MaterialQtyFormat, InvC)


                    End If
                Else
                    If listMaterialUnit(i).IsDefault Then

                        selectUnitID = listMaterialUnit(i).UnitLargeID
                        selPricePerUnit = listMaterialUnit(i).DefaultPrice
                        selectedUnitStockOnHand = (stockOnHand * listMaterialUnit(i).UnitLargeRatio) / listMaterialUnit(i).UnitSmallRatio
                        UnitNameSmall = "<span style=""color:blue;"">" & selectedUnitStockOnHand.ToString(formatObject.MaterialQtyFormat, InvC) & " " & listMaterialUnit(i).UnitLargeName & "</span>"
                        hdfStockOnHand.Value = selectedUnitStockOnHand.ToString(formatObject.MaterialQtyFormat, InvC)
                    End If
                End If
            Next
        Else
            ' No units gives a single "--" entry with value -1.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1
        End If

        ' The price box is overwritten with the unit's default price only when a unit was matched,
        ' so a typed price is replaced on every call that finds the unit.
        If selectUnitID > 0 Then
            ddlUnit.SelectedValue = selectUnitID
            txtPricePerUnit.Text = selPricePerUnit.ToString(formatObject.CurrencyFormat, InvC)
        End If

        ' The Unit action writes the price again, and only when it is positive.
        Select Case actionby
            Case FocusControl.Unit
                If selPricePerUnit > 0 Then
                    txtPricePerUnit.Text = selPricePerUnit.ToString(formatObject.CurrencyFormat, InvC)
                End If
        End Select
        ' This HTML fragment (stock quantity and unit name) is also passed as extra_text1 when a
        ' row is saved, and it appears in the rows table's extra column.
        lbMaterialStock.Text = UnitNameSmall

        '' เก็บค่าวัตถุดิบ หน่วย ไอดี
        hdfMaterialID.Value = materialID
        ' A unit ID of 0 means no unit matched. hdfDocDetailID lets ddlUnit_SelectedIndexChanged
        ' call this method again for the same row.
        hdfMaterialUnitID.Value = selectUnitID
        hdfDocDetailID.Value = editDocDetailID
    End Sub

    ''' <summary>
    ''' Runs when the material code box changes. It reloads the document and fills the entry line
    ''' for the typed code: default amount, zero discount, default unit, price and tax type, and the
    ''' recalculated total. If loading fails it uses the usual fallback.
    ''' </summary>
    Sub InitailMaterialInControl(actionBy As FocusControl)
        '' Detail
        Dim result_txt = ""
        Dim MaterialDetailList As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        Dim selPrice As Decimal
        Dim selAmount As Decimal = 0
        Dim selNetPrice As Decimal = 0
        Dim selDiscount As Decimal = 0
        Dim selIsDiscount As Boolean = False

        '' 1 Baht , 2 %
        If ddlDiscount.SelectedValue = 2 Then
            selIsDiscount = True
        End If

        ' The document is reloaded on each postback, because docData is rebuilt with the page and
        ' its rows are needed both for rendering and for the material lookup.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), result_txt) Then
            DisableButton(docData)

            ' An edit-mode initial render shows the full report. In every other case, only the
            ' entry line is refreshed from the typed code.
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                ShowReport(docData, FocusControl.Initail)
            Else
                ' ''สำหรับ ใส่จำนวน ส่วนลด ให้ คำนวณ กรณีไม่ มี Trigger ฝั่ง server
                MaterialDetailList = SearchMaterialByCodeAndName(docData, txtCode.Text, result_txt)

                If MaterialDetailList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = MaterialDetailList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ''--- จำนวนและส่วนลด
                    txtAmount.Text = MaterialDetailList(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    '' เพิ่มใน Add Material
                    UnitName(docData, FocusControl.Code, -1, MaterialDetailList(0).MaterialID, -1, CInt(Request.QueryString("DocumentShopID")))

                    '' เรียกราคา สต็อค จำนวน ล่าสุด แล้ว ตรวจสอบ กรณีใส่จำนวนสินค้าเกิน update มูลค่าสินค้า

                    If IsNumeric(txtAmount.Text) Then
                        selAmount = CDec(txtAmount.Text)
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        selDiscount = CDec(txtDiscount.Text)
                    End If

                    ' The VAT list follows the material's tax type, and the total is calculated
                    ' with that type, not with ddlVAT's earlier value.
                    ddlVAT.SelectedValue = MaterialDetailList(0).MaterialTaxType

                    selNetPrice = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, selDiscount, selIsDiscount, MaterialDetailList(0).MaterialTaxType)

                    lbTotal.Text = selNetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    UnitName(docData, FocusControl.Code, -1, 0, -1, CInt(Request.QueryString("DocumentShopID")))

                    lbTotal.Text = ""

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If
            End If
        Else

            ' If the document cannot be loaded, the load message is shown and the staff member's
            ' working document is displayed instead.
            msgResponse.Text = result_txt
            Dim isFoundDoc As Boolean
            CheckDocument(staffID, result_txt, isFoundDoc, docData)
            DisableButton(docData)
            ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Like InitailMaterialInControl, but it keeps the amount, discount and selected unit the user
    ''' typed, and moves focus according to focusControls. updateRows chooses whether the code comes
    ''' from the materialCode argument or from txtCode.
    ''' </summary>
    Sub SetMaterialInControl(focusControls As FocusControl, materialCode As String, updateRows As Boolean)
        '' Detail
        Dim result_txt = ""
        Dim MaterialDetailList As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        Dim selMaterialCode As String = ""
        Dim selAmount As Decimal = 0
        Dim selPrice As Decimal
        Dim selDiscount As Decimal = 0
        Dim selIsDiscount As Boolean = False

        Dim selNetPrice As Decimal = 0

        '' 1 Baht , 2 %
        If ddlDiscount.SelectedValue = 2 Then
            selIsDiscount = True
        End If

        ' Without updateRows the code comes from txtCode; with it, from the argument.
        If Not updateRows Then
            selMaterialCode = txtCode.Text
        Else
            selMaterialCode = materialCode
        End If

        ' Both boxes are converted directly here, so they must hold numbers before this method is
        ' called.
        selAmount = CDec(txtAmount.Text)
        selDiscount = CDec(txtDiscount.Text)

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), result_txt) Then
            DisableButton(docData)

            ' In edit mode the whole report is redrawn with focusControls, which recalculates the
            ' edited row's total. Otherwise only the entry line is refreshed.
            If Request.QueryString("ModeEdit") IsNot Nothing Then
                ShowReport(docData, focusControls)
            Else

                ' ''สำหรับ ใส่จำนวน ส่วนลด ให้ คำนวณ กรณีไม่ มี Trigger ฝั่ง server
                MaterialDetailList = SearchMaterialByCodeAndName(docData, selMaterialCode, result_txt)

                If MaterialDetailList.Count > 0 Then
                    btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = MaterialDetailList(0).MaterialName
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    ''--- จำนวนและส่วนลด
                    txtAmount.Text = selAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = selDiscount.ToString(formatObject.CurrencyFormat, InvC)

                    '' เพิ่มใน Add Material
                    UnitName(docData, focusControls, -1, MaterialDetailList(0).MaterialID, ddlUnit.SelectedValue, CInt(Request.QueryString("DocumentShopID")))

                    '' เรียกราคา สต็อค จำนวน ล่าสุด แล้ว ตรวจสอบ กรณีใส่จำนวนสินค้าเกิน update มูลค่าสินค้า
                    If IsNumeric(txtAmount.Text) Then
                        selAmount = CDec(txtAmount.Text)
                    End If

                    If IsNumeric(txtPricePerUnit.Text) Then
                        selPrice = CDec(txtPricePerUnit.Text)
                    End If

                    If IsNumeric(txtDiscount.Text) Then
                        selDiscount = CDec(txtDiscount.Text)
                    End If

                    ddlVAT.SelectedValue = MaterialDetailList(0).MaterialTaxType

                    selNetPrice = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, selDiscount, selIsDiscount, MaterialDetailList(0).MaterialTaxType)
                    lbTotal.Text = selNetPrice.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)

                    UnitName(docData, focusControls, -1, 0, ddlUnit.SelectedValue, CInt(Request.QueryString("DocumentShopID")))

                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                End If

                ' Focus moves the same way as in ShowReport.
                Select Case focusControls
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Request.QueryString("Action") IsNot Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                ''กรณีปกติ
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                ''กรณีเเก้ไข
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                End Select
            End If


        Else
            msgResponse.Text = result_txt
            Dim isFoundDoc As Boolean
            CheckDocument(staffID, result_txt, isFoundDoc, docData)
            DisableButton(docData)
            ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''--------------------------------------------------------------------------------------------------------------------- Header
    Function AddMaterialInDocDetial(materialId As Integer, Amount As Decimal, _
                                    UnitId As Integer, price As Decimal, _
                                    discountAmount As Decimal, discountPercent As Decimal, vatType As Integer, extra_text1 As String, _
                                    ByRef resultText As String) As Boolean

        ' The document is reloaded first so the new row is added to the current docData. The fixed
        ' zeros and empty strings fill detail fields this page does not use.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

            If Not objInv.AddDocDetailForRODocument(docData, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, "", 0.0, 0, 0, 0, 0, 0, 0, extra_text1, "", "", "", "", resultText) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Function UpdateMaterialInDocDetial(indexList As Integer, materialId As Integer, Amount As Decimal, _
                                    UnitId As Integer, price As Decimal, _
                                    discountAmount As Decimal, discountPercent As Decimal, vatType As Integer, extra_text1 As String, _
                                    ByRef resultText As String) As Boolean

        ' indexList is the row's position in DocDetailList, taken from hdfIndexList, which
        ' ShowReport set when the row was opened for editing.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

            If Not objInv.UpdateDocDetailForRODocument(docData, indexList, materialId, Amount, UnitId, price, discountAmount, discountPercent, vatType, 0, 0, 0, 0, 0, 0, 0, 0, extra_text1, "", "", "", "", resultText) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' The IDs come from the posted row checkboxes. The deletion is done by objInv against the
    ''' freshly loaded document.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId As Integer(), ByRef resultText As String) As Boolean
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
            If objInv.DeleteDocDetail(docDetailId, docData, resultText) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''----------------------------------------------------------------------------------------------------------------------------------- Button Header
    Function SearchMaterialByCodeAndName(docData As POSInventoryPOROModule.Document_Data, searchCode As String, ByRef resultText As String) As List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        ' Returns an empty list when nothing is found. Callers test Count before using the first
        ' entry.
        Dim materialDetailList As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)
        objInv.Material_GetMaterialByCode(searchCode, docData, materialDetailList, resultText)
        Return materialDetailList
    End Function

    Function StaffInfo(staffId As Integer) As String
        Dim result_txt = ""
        Dim staff As Staff_Data
        Dim staffName As String = ""
        If Staffs.StaffInfo(objDB, objCnn, staffId, staff, result_txt) Then
            ' First and last name are joined with two spaces. A failed lookup gives an empty
            ' string.
            staffName = staff.StaffFirstName & "  " & staff.StaffLastName
        Else
            staffName = ""
        End If

        Return staffName
    End Function


    Function CreateNewDocument(ByRef resultText As String) As Boolean
        Dim inventoryID As Integer
        ' -1 in the source list means no inventory was chosen, so the staff member's own inventory
        ' is used.
        If ddlInv.SelectedValue = -1 Then
            inventoryID = InvId
        Else
            inventoryID = ddlInv.SelectedValue
        End If

        ' The new IDs go into the hidden fields whether or not creation worked, because the
        ' caller's redirect URL reads them in both cases.
        If objInv.NewTransferDocument(DocumentTypeID, inventoryID, docData, resultText) Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function


    ''' <summary>
    ''' Overload for Action 4: the new transfer is created from an existing source document,
    ''' identified by its ID, shop, status and reference shop.
    ''' </summary>
    Function CreateNewDocument(ByVal documentId As Integer, documentShopId As Integer, documentStatusId As Integer, refDocumentShopID As Integer, ByRef resultText As String) As Boolean
        Dim inventoryID As Integer
        If ddlInv.SelectedValue = -1 Then
            inventoryID = InvId
        Else
            inventoryID = ddlInv.SelectedValue
        End If

        If objInv.NewTransferDocument(DocumentTypeID, inventoryID, documentId, documentShopId, documentStatusId, refDocumentShopID, docData, resultText) Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function


    Function SaveDocument(inventoryID As Integer, toventoryID As Integer, DocumentDate As Date, note As String, invoiceNo As String, DueDate As Date, ByRef resultText As String) As Boolean
        ' Note the argument order: DueDate is passed before invoiceNo here, although this method
        ' takes them the other way round.
        If objInv.SaveTransferOrRequestDocumentDataIntoDB(docData, inventoryID, toventoryID, DocumentDate, note, DueDate, invoiceNo, resultText) Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cancels through objInv. docData is passed ByRef, so the caller sees the updated document,
    ''' and the hidden fields get its IDs.
    ''' </summary>
    Function CancelDocment(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef resultText As String) As Boolean

        If objInv.CancelDocument(docData, resultText) Then

            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    Function ApproveDocument(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef resultText As String) As Boolean
        Dim NewDate As Date
        ' The approval date is checked first, and the date it returns is the one used for
        ' approval. When the check fails, the hidden fields are not updated.
        If CheckApproveDateDocument(docData, NewDate, resultText) Then
            If objInv.ApproveTransferDocumentData(docData, NewDate, resultText) Then
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID
                Return True
            Else
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' When the date is not valid for approval, newDocumentDate is reset to the document's own date
    ''' and False is returned with the message in resultText.
    ''' </summary>
    Function CheckApproveDateDocument(ByRef docData As POSInventoryPOROModule.Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
        If Not objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText) Then
            newDocumentDate = docData.DocumentDate
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' True when every row's material has enough stock to be transferred. The list is filled with
    ''' the amounts involved.
    ''' </summary>
    Function CheckMaterialInSockForTransfer(docData As POSInventoryPOROModule.Document_Data, ByRef listMaterialInStock As List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)) As Boolean
        If objInv.CheckMaterialInStockEnoughForTransferDocument(docData, listMaterialInStock) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region


#Region "Search Document"
    Function CheckDocument(StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As POSInventoryPOROModule.Document_Data) As Boolean

        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, foundDocument, docData, resultText) Then
            ' A working document left at status 0 is cancelled at once and drawn, so the staff
            ' member does not resume it. The hidden fields then take the found document's IDs.
            If docData.DocumentStatus = 0 Then
                objInv.CancelDocument(docData, resultText)
                ShowReport(docData, FocusControl.Initail)
            End If

            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads the document and its rows into docData, optionally together with an older document
    ''' (oldDocID/oldShopID, 0 for none). Its IDs are copied to the hidden fields on both outcomes.
    ''' </summary>
    Function LoadNewDocument(ShopID As Integer, DocID As Integer, oldShopID As Integer, oldDocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docData, resultText) Then
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.DocumentID
            hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Closes the connection opened in Page_Load once the page is done.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As System.EventArgs) Handles btnCreateDocument.ServerClick
        Dim resultText = ""
        ' Both outcomes redirect to Action=1. After a failure the hidden fields hold the working
        ' document found by CheckDocument.
        If CreateNewDocument(resultText) Then
            Response.Redirect("TransferWithCostDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        Else
            msgResponse.Text = resultText
            Dim isFoundDoc As Boolean
            CheckDocument(staffID, resultText, isFoundDoc, docData)
            DisableButton(docData)
            ShowReport(docData, FocusControl.Initail)
            Response.Redirect("TransferWithCostDocument.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
        End If
    End Sub

    Protected Sub btnSave_ServerClick(sender As Object, e As System.EventArgs) Handles btnSave.ServerClick
        ' The document date is built from the three lists. After ShowReport, each list normally
        ' holds only the document's own value.
        Dim _DocumentDate = New Date(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
        Dim _DueDate As Date
        '' Detail
        Dim result_txt = ""
        Dim _documentID = 0
        Dim _documentShopID = 0

        ' Without an Action, or with Action 1, the IDs come from the hidden fields. Otherwise they
        ' come from the query string, and missing values stay 0.
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            _documentID = CInt(hdfDocumentID.Value)
            _documentShopID = CInt(hdfDocumentShopID.Value)
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                _documentID = CInt(Request.QueryString("DocumentID"))
            End If
            If Request.QueryString("DocumentShopID") IsNot Nothing Then
                _documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        ' Loads with 0 old-document IDs so only this document is saved.
        If LoadNewDocument(_documentShopID, _documentID, 0, 0, result_txt) Then
            '' วันที่เอกสาร

            If RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1 Then
                ' A due date is built only when day, month and year are all chosen. Otherwise
                ' _DueDate stays at Date's default, which ShowReport shows as no due date.
                _DueDate = New Date(CInt(RdoDues_DdlYear.SelectedValue), CInt(RdoDues_DdlMonth.SelectedValue), CInt(RdoDues_DdlDay.SelectedValue))
            End If


            ' Success redirects to Action=2. Failure shows the message and redraws the staff
            ' member's working document.
            If Not SaveDocument(CInt(ddlInv.SelectedValue), CInt(ddlToInv.SelectedValue), _DocumentDate, txtNote.Text, txtInvoice.Text, _DueDate, result_txt) Then
                msgResponse.Text = result_txt
                Dim isFoundDoc As Boolean
                CheckDocument(staffID, result_txt, isFoundDoc, docData)
                DisableButton(docData)
                ShowReport(docData, FocusControl.Initail)
            Else
                Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the same ID selection as btnSave, then cancels the document and redirects to Action=2
    ''' on success.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As System.EventArgs) Handles btnCancelDocment.ServerClick
        Dim result_txt = ""

        Dim _documentID = 0
        Dim _documentShopID = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            _documentID = CInt(hdfDocumentID.Value)
            _documentShopID = CInt(hdfDocumentShopID.Value)
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                _documentID = CInt(Request.QueryString("DocumentID"))
            End If
            If Request.QueryString("DocumentShopID") IsNot Nothing Then
                _documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        If LoadNewDocument(_documentShopID, _documentID, 0, 0, result_txt) Then
            If Not CancelDocment(docData, result_txt) Then

                msgResponse.Text = result_txt
                Dim isFoundDoc As Boolean

                CheckDocument(staffID, result_txt, isFoundDoc, docData)
                DisableButton(docData)
                ShowReport(docData, FocusControl.Initail)
            Else

                Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the document search popup with the current document and the selected inventories. The
    ''' popup page is named by RequestFormID.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick
        Dim invSelectUrl = ""
        invSelectUrl = "window.open('SearchTranferOrRequestDocument.aspx?RequestFormID=TransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", invSelectUrl, True)
    End Sub

    ''===================== ผู้ใช้ อาจ มี Requirement ว่า ให้ทำการแก้ไขเอกสาร ดังนั้นไม่ให้ บันทึกอัตโนมัติ นะจ้ะ
    Protected Sub txtCode_TextChanged(sender As Object, e As EventArgs) Handles txtCode.TextChanged
        ' A code change only refreshes the entry line; nothing is saved.
        InitailMaterialInControl(FocusControl.Code)
    End Sub

    ''' <summary>
    ''' Reads the entry line, checks stock unless the property allows transfers without stock, then
    ''' adds a row (Action 2) or updates the edited row (Action 3) and redirects back to Action=2.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(sender As Object, e As System.EventArgs) Handles btnSaveMaterial.ServerClick
        Dim resultText = ""
        Dim amout As Decimal = 0
        Dim price As Decimal = 0
        Dim discountPercent As Decimal = 0
        Dim discountAmount As Decimal = 0
        Try
            If IsNumeric(txtAmount.Text) Then
                amout = CDec(txtAmount.Text)
            End If

            If IsNumeric(txtPricePerUnit.Text) Then
                price = CDec(txtPricePerUnit.Text)
            End If

            ' Discount type 2 fills the percent field and any other type fills the amount field,
            ' so only one of them is non-zero. Text that is not numeric counts as 0.
            If ddlDiscount.SelectedValue = 2 Then
                If IsNumeric(txtDiscount.Text) Then
                    discountPercent = CDec(txtDiscount.Text)
                End If
            Else
                If IsNumeric(txtDiscount.Text) Then
                    discountAmount = CDec(txtDiscount.Text)
                End If
            End If

            '----- DB Enable Transfer When No Material In Stock

            Dim dtMaterialEnable As New DataTable
            Dim isEnableMaterial As Integer = 0
            ' AllowTranferWhenNoMaterialInStock comes from the first property row. A missing row
            ' counts as 0, meaning not allowed.
            dtMaterialEnable = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)

            If dtMaterialEnable.Rows.Count > 0 Then
                isEnableMaterial = CInt(dtMaterialEnable.Rows(0).Item("AllowTranferWhenNoMaterialInStock"))
            Else
                isEnableMaterial = 0
            End If

            ' When not allowed, an amount above hdfStockOnHand (stock in the chosen unit, set by
            ' UnitName) shows an alert and stops. Example: amount 5 against stock 3.00 stops; 3
            ' against 3.00 continues.
            If isEnableMaterial = 0 Then
                '' สต๊อกไม่พอแจ้งๆ
                If (Convert.ToDouble(amout) > CDbl(hdfStockOnHand.Value)) Then
                    '' เพราะมันรวมลบแสดงทศนิยม เลยต้อง convert ไม่งั้น ลบกันบ่งงง
                    Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! สต๊อกสินค้าไม่เพียงพอต่อการโอนย้าย กรุณาตรวจสอบสต๊อกสินค้าอีกครั้ง');", True)
                    Return

                End If

            End If

            ' Action 2 adds a new row. Action 3 updates the row at hdfIndexList, which ShowReport
            ' set. Any other Action does nothing. lbMaterialStock's HTML is stored as the row's
            ' extra text.
            If Request.QueryString("Action") = 2 Then
                ''กรณีปกติ
                If AddMaterialInDocDetial(hdfMaterialID.Value, amout, _
                                          ddlUnit.SelectedValue, price, _
                                          discountAmount, discountPercent, ddlVAT.SelectedValue, lbMaterialStock.Text, resultText) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Dim isFoundDoc As Boolean
                    CheckDocument(staffID, resultText, isFoundDoc, docData)
                    DisableButton(docData)
                    ShowReport(docData, FocusControl.Initail)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                ''กรณีเเก้ไข
                If UpdateMaterialInDocDetial(hdfIndexList.Value, hdfMaterialID.Value, amout, _
                                        ddlUnit.SelectedValue, price, _
                                        discountAmount, discountPercent, ddlVAT.SelectedValue, lbMaterialStock.Text, resultText) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = resultText
                    Dim isFoundDoc As Boolean
                    CheckDocument(staffID, resultText, isFoundDoc, docData)
                    DisableButton(docData)
                    ShowReport(docData, FocusControl.Initail)
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed conversion, is shown as text in the message label.
            msgResponse.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Leaves row-edit mode by reloading the document in Action 2.
    ''' </summary>
    Protected Sub btnCancelMaterial_ServerClick(sender As Object, e As System.EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)

    End Sub

    ''' <summary>
    ''' Approves after checking that the document has rows and enough stock. When stock is short, a
    ''' popup lists the shortfall and approval still goes ahead only if the property allows
    ''' transfers without stock.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(sender As Object, e As System.EventArgs) Handles btnAppove.ServerClick
        Dim result_txt = ""
        Dim _documentID = 0
        Dim _documentShopID = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            _documentID = CInt(hdfDocumentID.Value)
            _documentShopID = CInt(hdfDocumentShopID.Value)
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                _documentID = CInt(Request.QueryString("DocumentID"))
            End If
            If Request.QueryString("DocumentShopID") IsNot Nothing Then
                _documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If
        Dim listMaterialStockTransfer = New List(Of POSInventoryPOROModule.MaterialTransferAndCurrentAmount_Data)

        If LoadNewDocument(_documentShopID, _documentID, 0, 0, result_txt) Then

            ' An empty document is not approved and only triggers the language alert.
            If docData.DocDetailList.Count > 0 Then

                ' Enough stock for every row means approval goes ahead directly.
                If CheckMaterialInSockForTransfer(docData, listMaterialStockTransfer) Then
                    ''-- จำนวน material ที่ ต่างสาขาขอมา > จำนวน material hq.
                    ''--       สต็อคไม่พอ HQ หรือ สาขา ห้ามโอน
                    If Not ApproveDocument(docData, result_txt) Then
                        msgResponse.Text = result_txt
                        Dim isFoundDoc As Boolean
                        CheckDocument(staffID, result_txt, isFoundDoc, docData)
                        DisableButton(docData)
                        ShowReport(docData, FocusControl.Initail)
                    Else
                        Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                    End If
                Else

                    ' The same property flag that btnSaveMaterial reads, here deciding whether a
                    ' shortfall blocks approval.
                    Dim dtMaterialEnable As New DataTable
                    Dim isEnableMaterial As Integer = 0
                    dtMaterialEnable = objDB.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", objCnn)

                    If dtMaterialEnable.Rows.Count > 0 Then
                        isEnableMaterial = CInt(dtMaterialEnable.Rows(0).Item("AllowTranferWhenNoMaterialInStock"))
                    Else
                        isEnableMaterial = 0
                    End If

                    Dim invSelectUrl = ""
                    ' The shortfall popup opens even when approval then goes ahead, so the user
                    ' sees which materials are short.
                    invSelectUrl = "window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
                    Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", invSelectUrl, True)

                    If isEnableMaterial <> 0 Then
                        If Not ApproveDocument(docData, result_txt) Then
                            msgResponse.Text = result_txt
                            Dim isFoundDoc As Boolean
                            CheckDocument(staffID, result_txt, isFoundDoc, docData)
                            DisableButton(docData)
                            ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If

                    End If

                End If
            Else
                ' Apostrophes are removed because the text sits inside a single-quoted JavaScript
                ' string.
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" + msgCheckMaterial.Replace("'", "") + "');", True)
            End If
        End If

    End Sub

    ''------------------------------ Delete Material
    Protected Sub btnDelete_ServerClick(sender As Object, e As System.EventArgs) Handles btnDelete.ServerClick
        ' Turns the comma-joined checkbox values into an integer array of DocDetailIDs, then
        ' deletes those rows in Action 2 or Action 3 and returns to Action=2.
        Dim docDetailId() As Integer
        Dim result_txt = ""
        Dim checkedIDs As String = ""

        ' Checked boxes sharing the name "chk" post their values joined by commas, for example
        ' "12,15".
        checkedIDs = Request.Form("chk")

        Dim optionCheck() As String

        If checkedIDs <> "" Then
            ' Example: "12,15" becomes {12, 15}. The array grows by one for each value, and each
            ' string is converted to Integer on assignment.
            If checkedIDs.IndexOf(",") >= 0 Then
                optionCheck = checkedIDs.Split(","c)
                ReDim docDetailId(-1)

                For j = 0 To optionCheck.Length - 1
                    ReDim Preserve docDetailId(docDetailId.Length)
                    docDetailId(docDetailId.Length - 1) = optionCheck(j)
                Next
            Else
                ' A single value such as "12" becomes {12}.
                ReDim docDetailId(-1)
                ReDim Preserve docDetailId(docDetailId.Length)
                docDetailId(docDetailId.Length - 1) = checkedIDs
            End If
        Else
            ' With nothing checked, the array gets one element left at 0. Count is therefore 1 and
            ' the delete call below is still made, with ID 0.
            ReDim docDetailId(-1)
            ReDim Preserve docDetailId(docDetailId.Length)
        End If

        ' The delete runs for Action 2 and Action 3 in the same way. Any other Action does
        ' nothing.
        If docDetailId.Count > 0 Then
            If Request.QueryString("Action") = 2 Then
                ''กรณีปกติ
                If DeleteMaterialInDocDetail(docDetailId, result_txt) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = result_txt
                    Dim isFoundDoc As Boolean
                    CheckDocument(staffID, result_txt, isFoundDoc, docData)
                    DisableButton(docData)
                    ShowReport(docData, FocusControl.Initail)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                ''กรณีเเก้ไข
                If DeleteMaterialInDocDetail(docDetailId, result_txt) Then
                    Response.Redirect("TransferWithCostDocument.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                Else
                    msgResponse.Text = result_txt
                    Dim isFoundDoc As Boolean
                    CheckDocument(staffID, result_txt, isFoundDoc, docData)
                    DisableButton(docData)
                    ShowReport(docData, FocusControl.Initail)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the source inventory rebuilds the destination list.
    ''' </summary>
    Protected Sub ddlInv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlInv.SelectedIndexChanged
        ToShopInfo(0, ddlInv.SelectedValue)
    End Sub

    ''' <summary>
    ''' Same popup as the document search, but with Action=4, so a picked request document comes
    ''' back to Page_Load's create-from-request path.
    ''' </summary>
    Protected Sub btnSearchRequestDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchRequestDocument.ServerClick
        Dim invSelectUrl = ""
        invSelectUrl = "window.open('SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", invSelectUrl, True)
    End Sub

    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick
        Dim invSelectUrl = ""

        Dim typeReport As Integer = 1

        ' When the print setting is 1, one shared report page is opened. Otherwise the transfer
        ' report page is opened.
        If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then

            invSelectUrl = "window.open('Report/CrDocRequestAndTransfer.aspx?docID=" & hdfDocumentID.Value & "&docShopID=" & hdfDocumentShopID.Value & "&docTypeID=" & DocumentTypeID & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Else
            ' Report type 1 is used when no invoice or reference number is entered, and type 2
            ' when one is.
            If txtInvoice.Text = "" Then
                typeReport = 1
            Else
                typeReport = 2
            End If
            invSelectUrl = "window.open('Report/CRReportTransferWithCostDocument.aspx?ViewRPT=" & typeReport & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        End If
        Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", invSelectUrl, True)
    End Sub

    Protected Sub btnSearchMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSearchMaterial.ServerClick
        If (checkConHQ) Then
            Dim invSearchMaterialUrl = ""
            ' The current Action is URL-encoded and passed on, so the search popup can return to
            ' the same mode.
            invSearchMaterialUrl = "window.open('SearchMaterials.aspx?Action=" & HttpUtility.UrlEncode(Request.QueryString("Action")) & "&RequestFormID=TransferWithCostDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", invSearchMaterialUrl, True)
        End If
    End Sub


    ''' <summary>
    ''' On a unit change, the document is reloaded and UnitName is called with the chosen unit. This
    ''' refreshes that unit's price, stock and hidden IDs for the material and row kept in the
    ''' hidden fields.
    ''' </summary>
    Protected Sub ddlUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim resultText = ""

        Dim _documentID = 0
        Dim _documentShopID = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            _documentID = CInt(hdfDocumentID.Value)
            _documentShopID = CInt(hdfDocumentShopID.Value)
        Else
            If Request.QueryString("DocumentID") IsNot Nothing Then
                _documentID = CInt(Request.QueryString("DocumentID"))
            End If
            If Request.QueryString("DocumentShopID") IsNot Nothing Then
                _documentShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        If LoadNewDocument(_documentShopID, _documentID, 0, 0, resultText) Then
            ' hdfDocDetailID and hdfMaterialID were set by the last UnitName call, so the same row
            ' and material are refreshed.
            UnitName(docData, FocusControl.Price, CInt(hdfDocDetailID.Value), CInt(hdfMaterialID.Value), CInt(ddlUnit.SelectedValue), CInt(Request.QueryString("DocumentShopID")))
        End If
    End Sub

End Class
