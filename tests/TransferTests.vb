Imports System.Net
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the running page over HTTP. Staff 1 works at the head office (1), staff 3 at Branch Bangna (3),
' staff 2 (a clerk, who may not approve or cancel) at Branch Silom (2); the sample stock is in stubs/sample.sql.
Public Class TransferTests

    ' A new document of the staff at the inventory, saved with the header; the browser is left on it.
    Private Shared Function SavedDocument(staffID As Integer, inv As Integer, toInv As Integer, Optional invoice As String = "") As Browser
        ' Staff 2 signs in as the clerk and every other staff as the manager, matching the role
        ' PageUrl gives them.
        Dim b As New Browser(If(staffID = 2, "clerk", "manager"), If(staffID = 2, "clerk1", "manager1"))
        ' The ddlInv post sets the from inventory, which refills the to list before the save picks
        ' from it.
        b.Open(Browser.PageUrl(staffID, inv)).PostBack("btnCreateDocument")
        b.PostBack("ddlInv", New Dictionary(Of String, String) From {{"ddlInv", CStr(inv)}})
        b.PostBack("btnSave", New Dictionary(Of String, String) From {{"ddlToInv", CStr(toInv)}, {"txtInvoice", invoice}})
        ' Action=2 marks a saved document. The browser stays on it, so lines can be added next.
        Assert.Equal("2", b.Query("Action"))
        Return b
    End Function

    Private Shared Sub Lookup(b As Browser, code As String)
        ' Posting txtCode as the event target does what the box's onchange does: it looks the code
        ' up.
        b.PostBack("txtCode", New Dictionary(Of String, String) From {{"txtCode", code}})
    End Sub

    Private Shared Sub AddLine(b As Browser, code As String, amount As String, Optional discount As String = "0", Optional percent As Boolean = False, Optional unit As String = Nothing)
        Lookup(b, code)
        ' The unit change is posted on its own first, so price and stock are shown in that unit
        ' before the line is saved.
        If unit IsNot Nothing Then b.PostBack("ddlUnit", New Dictionary(Of String, String) From {{"ddlUnit", unit}})
        ' A ddlDiscount of 2 makes the discount a percent, and 1 makes it an amount in baht.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", amount}, {"txtDiscount", discount}, {"ddlDiscount", If(percent, "2", "1")}})
    End Sub

    ' The rows of the lines table, each as its cells' texts.
    Private Shared Function Lines(b As Browser) As List(Of String())
        ' Only rows with class row0 or row1 are read, which skips header and footer rows. Tests
        ' index the cells as 2 code, 5 amount, 6 unit, 7 price, 8 discount, 9 VAT kind and 10 net
        ' price.
        Dim rows = Regex.Matches(b.Html, "<tr class=""row[01]"">(.*?)</tr>", RegexOptions.Singleline)
        Return rows.Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).
                               Select(Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]*>", "")).Trim()).ToArray()).ToList()
    End Function

    Private Shared Function LineIDs(b As Browser) As List(Of String)
        ' The values of the chk boxes, in table row order, are the line IDs that the edit URL and
        ' the delete post use.
        Return Regex.Matches(b.Html, "name=""chk"" value=""(\d+)""").Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ' The stock of the material at the inventory, as the page shows it on a new document there.
    Private Shared Function Stock(inv As Integer, code As String) As String
        ' Inventory 3 is read as staff 3 and any other inventory as staff 1. Each call uses a
        ' fresh manager session on a new document, so it leaves the browser under test untouched.
        Dim staffID = If(inv = 3, 3, 1)
        Dim b = New Browser().Open(Browser.PageUrl(staffID, inv)).PostBack("btnCreateDocument")
        Lookup(b, code)
        Return b.Text("lbMaterialStock")
    End Function

    <Fact>
    Public Sub OpeningThePage_ShowsLanguageListsStatusAndControls()
        Dim b = New Browser().Open(Browser.PageUrl(3, 3))
        Assert.Equal("Transfer with cost", b.Text("lt"))
        Assert.Equal("New document", b.Text("btnCreateDocument").Trim())
        Assert.Equal("Sub total", b.Text("lf1"))
        Assert.Equal("-", b.Text("lbDocumentStatus"))
        Assert.Equal({"1=Head office", "2=Branch Silom", "3=Branch Bangna"}, b.Options("ddlInv"))
        Assert.Equal("3", b.Selected("ddlInv"))
        ' From inventory 3 the to list offers only the head office.
        Assert.Equal({"1=Head office"}, b.Options("ddlToInv"))
        ' The document date's day list holds only today.
        Assert.Equal({$"{Now.Day}={Now.Day}"}, b.Options("RdoDocs_DdlDay"))
        Assert.Equal("-1", b.Selected("RdoDues_DdlYear"))
        Assert.Contains("class=""menu""", b.Html)
        Assert.Contains("class=""footer""", b.Html)
        Assert.Matches("id=""btnSave""[^>]*disabled", b.Html)

        ' Language 2 switches labels to Thai and shows years in the Buddhist era, the Gregorian
        ' year plus 543, while the option values stay Gregorian.
        b.Open(Browser.PageUrl(3, 3, 2))
        Assert.Equal("โอนสินค้าพร้อมต้นทุน", b.Text("lt"))
        Assert.Equal("สร้างเอกสาร", b.Text("btnCreateDocument").Trim())
        Assert.Contains($"{Now.Year}={Now.Year + 543}", b.Options("RdoDues_DdlYear"))
        Assert.Contains("1=มกราคม", b.Options("RdoDues_DdlMonth"))
    End Sub

    <Fact>
    Public Sub MissingOrWrongParameters_OrNoSignIn_SendToLogout()
        ' A missing LangID, and then a StaffID that is not a number, both end in a redirect to
        ' logout.aspx.
        Dim b = New Browser().Open(Browser.PageUrl(1, 1).Replace("LangID=1&", ""))
        Assert.EndsWith("/logout.aspx", b.Redirects.Last())
        b.Open(Browser.PageUrl(1, 1).Replace("StaffID=1", "StaffID=x"))
        Assert.EndsWith("/logout.aspx", b.Redirects.Last())
        ' A browser that never signed in is sent to logout too.
        Dim anonymous = New Browser(Nothing).Open(Browser.PageUrl(1, 1))
        Assert.EndsWith("/logout.aspx", anonymous.Redirects.Last())
        Dim wrong = New Browser("manager", "nope").Open(Browser.PageUrl(1, 1))
        Assert.EndsWith("/logout.aspx", wrong.Redirects.Last())
    End Sub

    <Fact>
    Public Sub CreatingThenSavingTheHeader_NumbersAndSavesTheDocument()
        Dim b = New Browser().Open(Browser.PageUrl(1, 1)).PostBack("btnCreateDocument")
        ' Action=1 marks a created but unsaved document. Its number is already assigned and stays
        ' the same through the save.
        Assert.Equal("1", b.Query("Action"))
        Assert.Equal("Working", b.Text("lbDocumentStatus"))
        Assert.NotEqual("", b.Text("lbDocumentNumber"))
        Assert.Equal("Transfer with cost", b.Text("lbDocumentName"))
        Dim number = b.Text("lbDocumentNumber")

        ' The due date comes from the RdoDues day, month and year lists, here with a year after
        ' the current one.
        b.PostBack("btnSave", New Dictionary(Of String, String) From {
            {"ddlToInv", "3"}, {"txtInvoice", "INV-7"}, {"txtNote", "for the new shelf"},
            {"RdoDues_DdlDay", "5"}, {"RdoDues_DdlMonth", "1"}, {"RdoDues_DdlYear", CStr(Now.Year + 1)}})
        Assert.Equal("2", b.Query("Action"))
        Assert.Equal("Saved", b.Text("lbDocumentStatus"))
        Assert.Equal(number, b.Text("lbDocumentNumber"))
        Assert.Equal("3", b.Selected("ddlToInv"))
        Assert.Equal("INV-7", b.Value("txtInvoice"))
        Assert.Contains("for the new shelf", b.Html)
        Assert.Equal({"5", "1", CStr(Now.Year + 1)}, {b.Selected("RdoDues_DdlDay"), b.Selected("RdoDues_DdlMonth"), b.Selected("RdoDues_DdlYear")})
        Assert.Contains("Created by: Somchai  Jaidee", Regex.Replace(b.Html, "<[^>]*>", ""))

        ' Opening the page again shows the staff's saved document; an unsaved one is dropped.
        b.Open(Browser.PageUrl(1, 1))
        Assert.Equal(number, b.Text("lbDocumentNumber"))
        ' A document that was created but not saved is not shown again, so the status falls back
        ' to -.
        b.PostBack("btnCreateDocument").Open(Browser.PageUrl(1, 1))
        Assert.Equal("-", b.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub LookingUpACode_ShowsNameUnitPriceStockAndTotal_OrNoData()
        Dim b = SavedDocument(1, 1, 2)
        Lookup(b, "M001")
        Assert.Equal("Drinking water 600 ml", b.Text("lbMaterialName"))
        Assert.Equal("1", b.Selected("ddlUnit"))
        Assert.Equal("10.00", b.Value("txtPricePerUnit"))
        Assert.Matches("^\d+\.00 Bottle$", b.Text("lbMaterialStock"))
        Assert.Equal("2", b.Selected("ddlVAT"))
        ' Unit 1 of M001 costs 10.00 with VAT kind 2, so one bottle totals 10.00 plus 7 %, which
        ' is 10.70.
        Assert.Equal("10.70", b.Text("lbTotal"))

        Lookup(b, "NOPE")
        Assert.Equal("No Data", b.Text("lbMaterialName"))
        Assert.Matches("id=""lbMaterialName"" style=""color:(Red|#FF0000)", b.Html)
        Assert.Matches("id=""btnSaveMaterial""[^>]*disabled", b.Html)

        ' The return from the material search fills the line the same way.
        b.Open(Browser.PageUrl(1, 1, extra:=$"&Action=2&DocumentID={b.Query("DocumentID")}&DocumentShopID=1&selMaterial=1&MaterialCode=M002"))
        Assert.Equal("Jasmine rice", b.Text("lbMaterialName"))
        Assert.Equal("40.00", b.Text("lbTotal"))
    End Sub

    <Fact>
    Public Sub ChangingTheUnit_ShowsPriceAndStockInThatUnit()
        Dim b = SavedDocument(1, 1, 2)
        Lookup(b, "M001")
        ' The number before the first space of the stock text is parsed in the invariant culture
        ' to match the page's format.
        Dim bottles = Decimal.Parse(b.Text("lbMaterialStock").Split(" "c)(0), Globalization.CultureInfo.InvariantCulture)
        b.PostBack("ddlUnit", New Dictionary(Of String, String) From {{"ddlUnit", "2"}})
        ' Unit 2, a pack of 12, costs 110.00, and the stock shown is the bottle count divided by
        ' 12 to two decimals.
        Assert.Equal("110.00", b.Value("txtPricePerUnit"))
        Assert.Equal((bottles / 12).ToString("0.00", Globalization.CultureInfo.InvariantCulture) & " Pack of 12", b.Text("lbMaterialStock"))
    End Sub

    <Fact>
    Public Sub AddingLines_ComputesDiscountsVatKindsAndTotals()
        Dim b = SavedDocument(1, 1, 2)
        AddLine(b, "M002", "2", "10")              ' N: 80 - 10 baht
        AddLine(b, "M003", "3", "10", True)        ' E: 90 - 10 %, VAT 7/107 inside
        AddLine(b, "M001", "1", unit:="2")         ' V: one pack of 12 at 110, VAT 7 % added
        Dim rows = Lines(b)
        Assert.Equal(3, rows.Count)
        Assert.Equal({"M002", "2.00", "Kilogram", "40.00", "10.00", "N", "70.00"}, {rows(0)(2), rows(0)(5), rows(0)(6), rows(0)(7), rows(0)(8), rows(0)(9), rows(0)(10)})
        ' M003 is 3 at 30.00, which is 90. A 10 % discount is 9.00, leaving a net of 81.00.
        Assert.Equal({"M003", "9.00", "E", "81.00"}, {rows(1)(2), rows(1)(8), rows(1)(9), rows(1)(10)})
        Assert.Equal({"M001", "Pack of 12", "110.00", "V", "117.70"}, {rows(2)(2), rows(2)(6), rows(2)(7), rows(2)(9), rows(2)(10)})
        ' Sub total is 80 + 90 + 110 = 280, discounts are 10 + 9 = 19, and net is 261. VAT is 81 ×
        ' 7/107 ≈ 5.30 inside the E line plus 110 × 7 % = 7.70 on the V line, 13.00 in all. Only
        ' the added 7.70 raises the grand total, to 268.70.
        Assert.Equal("280.00", b.Text("lbSubTotal"))
        Assert.Equal("19.00", b.Text("lbDiscount"))
        Assert.Equal("261.00", b.Text("lbNetPrice"))
        Assert.Equal("13.00", b.Text("lbTotalVAT"))
        Assert.Equal("268.70", b.Text("lbGrandTotal"))
    End Sub

    <Fact>
    Public Sub AddingMoreThanTheStock_IsRefusedWithTheStockAlert()
        Dim b = SavedDocument(1, 1, 2)
        AddLine(b, "M003", "100000")
        ' The page answers with its stock alert. Reopening the saved document then shows that the
        ' refused line was never stored.
        Assert.Contains("alert('! สต๊อกสินค้าไม่เพียงพอ", b.Html)
        b.Open(Browser.PageUrl(1, 1, extra:=$"&Action=2&DocumentID={b.Query("DocumentID")}&DocumentShopID=1"))
        Assert.Empty(Lines(b))
    End Sub

    <Fact>
    Public Sub EditingALine_FillsTheFormAndUpdatesIt_OrGoesBack()
        Dim b = SavedDocument(1, 1, 2)
        AddLine(b, "M002", "10", "5", True)
        AddLine(b, "M003", "1", "2")
        ' The second line is M003: 1 at 30.00 less 2 baht, which is 28.00.
        Dim id = LineIDs(b)(1)
        Dim docID = b.Query("DocumentID")
        ' Action=3 with ModeEdit=1 and a DocDetailID opens that one line of the saved document for
        ' editing.
        Dim editUrl = Function(lineID As String) Browser.PageUrl(1, 1, extra:=$"&Action=3&ModeEdit=1&DocDetailID={lineID}&DocumentID={docID}&DocumentShopID=1")
        b.Open(editUrl(id))
        Assert.Equal("M003", b.Value("txtCode"))
        Assert.Equal("1.00", b.Value("txtAmount"))
        Assert.Equal("White sugar", b.Text("lbMaterialName"))
        Assert.Equal({"1", "2.00", "28.00"}, {b.Selected("ddlDiscount"), b.Value("txtDiscount"), b.Text("lbTotal")})
        ' The other lines stay listed while one is being edited.
        Assert.Single(Lines(b).Where(Function(r) r(2) = "M002"))

        b.PostBack("btnCancelMaterial")
        ' Cancelling the edit returns to the saved document at Action=2.
        Assert.Equal("2", b.Query("Action"))

        b.Open(editUrl(id))
        ' Only amount and price change, and the 2 baht discount stays, so 4 × 25 − 2 = 98.00.
        b.PostBack("btnSaveMaterial", New Dictionary(Of String, String) From {{"txtAmount", "4"}, {"txtPricePerUnit", "25"}})
        Dim rows = Lines(b)
        Assert.Equal({"M002", "M003"}, rows.Select(Function(r) r(2)))
        Assert.Equal({"4.00", "25.00", "98.00"}, {rows(1)(5), rows(1)(7), rows(1)(10)})
        ' The line keeps its ID and its place, so it was updated rather than deleted and added
        ' again.
        Assert.Equal(id, LineIDs(b)(1))

        ' A percent line opens as percent, and saved unchanged keeps its percent and net price.
        b.Open(editUrl(LineIDs(b)(0)))
        ' M002 was 10 at 40.00 less 5 %: 400 − 20 = 380.00.
        Assert.Equal({"2", "5.00", "380.00"}, {b.Selected("ddlDiscount"), b.Value("txtDiscount"), b.Text("lbTotal")})
        b.PostBack("btnSaveMaterial")
        Dim percentLine = Lines(b)(0)
        Assert.Equal({"20.00", "380.00"}, {percentLine(8), percentLine(10)})
    End Sub

    <Fact>
    Public Sub DeletingCheckedLines_RemovesOnlyThose()
        Dim b = SavedDocument(1, 1, 2)
        AddLine(b, "M001", "1")
        AddLine(b, "M002", "1")
        AddLine(b, "M003", "1")
        Dim ids = LineIDs(b)
        ' Only the first and third lines are checked. That leaves M002, whose one kilogram at
        ' 40.00 with kind N is the whole grand total.
        b.PostBack("btnDelete", checked:={ids(0), ids(2)})
        Assert.Equal({"M002"}, Lines(b).Select(Function(r) r(2)))
        Assert.Equal("40.00", b.Text("lbGrandTotal"))
    End Sub

    <Fact>
    Public Sub Approving_MovesTheStock_OrIsRefused()
        ' No lines: the alert.
        Dim b = SavedDocument(1, 1, 3)
        b.PostBack("btnAppove")
        Assert.Contains("alert('This document has no items.')", b.Html)
        ' Status Saved shows that the refused approval changed nothing.
        Assert.Equal("Saved", b.Text("lbDocumentStatus"))

        ' Enough stock: approved, and the amount in base units leaves the one inventory for the other.
        Dim fromBefore = Stock(1, "M003"), toBefore = Stock(3, "M003")
        AddLine(b, "M003", "2")
        b.PostBack("btnAppove")
        Assert.Equal("Approved", b.Text("lbDocumentStatus"))
        Assert.Contains("Approve by: Somchai  Jaidee", Regex.Replace(b.Html, "<[^>]*>", ""))
        ' Two base units leave inventory 1 and arrive at inventory 3.
        Assert.Equal(Shifted(fromBefore, -2), Stock(1, "M003"))
        Assert.Equal(Shifted(toBefore, 2), Stock(3, "M003"))

        ' A clerk may neither approve nor cancel.
        Dim clerk = SavedDocument(2, 2, 1)
        Assert.Matches("id=""btnAppove""[^>]*disabled", clerk.Html)
        Assert.Matches("id=""btnCancelDocment""[^>]*disabled", clerk.Html)
    End Sub

    Private Shared Function Shifted(stock As String, change As Decimal) As String
        ' Splits at the first space only, so a unit name like Pack of 12 stays whole. For example,
        ' Shifted("50.00 Kilogram", -2) gives "48.00 Kilogram", and amounts of 1,000 or more gain
        ' a comma separator.
        Dim parts = stock.Split(" "c, 2)
        Return (Decimal.Parse(parts(0), Globalization.CultureInfo.InvariantCulture) + change).ToString("#,##0.00", Globalization.CultureInfo.InvariantCulture) & " " & parts(1)
    End Function

    <Fact>
    Public Sub ApprovingMoreThanTheStock_OpensTheShortageWindow()
        ' Branch Silom holds 10 kg of rice: two documents take 8 kg each, and the first approved leaves 2.
        Dim first = SavedDocument(1, 2, 1)
        AddLine(first, "M002", "8")
        Dim second = SavedDocument(1, 2, 3)
        AddLine(second, "M002", "8")
        second.PostBack("btnAppove")
        Assert.Equal("Approved", second.Text("lbDocumentStatus"))

        ' Reopening the first document loads its state after the other approval. The leading slash
        ' is trimmed so the path resolves under Site rather than the host root.
        first.Open(first.Url.PathAndQuery.TrimStart("/"c))
        first.PostBack("btnAppove")
        ' The refused approval opens the stock shortage page for this document and leaves it
        ' Saved.
        Assert.Contains("window.open('MaterialInSockForTransfer.aspx?Action=1&DocumentID=" & first.Query("DocumentID"), first.Html)
        Assert.Equal("Saved", first.Text("lbDocumentStatus"))
    End Sub

    <Fact>
    Public Sub CancellingTheDocument_MarksItCancelled()
        Dim b = SavedDocument(1, 1, 2)
        b.PostBack("btnCancelDocment")
        Assert.Equal("Cancelled", b.Text("lbDocumentStatus"))
        Assert.Contains("Cancel by: Somchai  Jaidee", Regex.Replace(b.Html, "<[^>]*>", ""))
        ' Once cancelled, the header can no longer be saved.
        Assert.Matches("id=""btnSave""[^>]*disabled", b.Html)
    End Sub

    <Fact>
    Public Sub ATransferFromARequestDocument_TakesOverItsLines()
        ' Action=4 takes over request document 1 of shop 2. The result is a saved transfer at
        ' Action=2 to inventory 2, holding the request's two lines in their own units.
        Dim b = New Browser().Open(Browser.PageUrl(1, 1, extra:="&Action=4&DocumentID=1&DocumentShopID=2&DocumentStatus=2&RefDocumentShopID=1"))
        Assert.Equal("2", b.Query("Action"))
        Assert.Equal("Saved", b.Text("lbDocumentStatus"))
        Assert.Equal("2", b.Selected("ddlToInv"))
        Dim rows = Lines(b)
        Assert.Equal({"M001 2.00 Pack of 12", "M002 5.00 Kilogram"}, rows.Select(Function(r) $"{r(2)} {r(5)} {r(6)}"))
    End Sub

    <Fact>
    Public Sub ChangingTheFromInventory_ChangesTheToList()
        Dim b = New Browser().Open(Browser.PageUrl(1, 1)).PostBack("btnCreateDocument")
        ' The to list leaves out the from inventory. After switching to inventory 2, its first
        ' entry, the head office, is selected.
        Assert.Equal({"2=Branch Silom", "3=Branch Bangna"}, b.Options("ddlToInv"))
        b.PostBack("ddlInv", New Dictionary(Of String, String) From {{"ddlInv", "2"}})
        Assert.Equal({"1=Head office", "3=Branch Bangna"}, b.Options("ddlToInv"))
        Assert.Equal("1", b.Selected("ddlToInv"))
    End Sub

    <Fact>
    Public Sub TheWindowButtons_OpenTheirPages()
        Dim b = SavedDocument(1, 1, 2)
        Dim doc = $"DocumentID={b.Query("DocumentID")}&DocumentShopID=1"
        b.PostBack("btnSeachDocument")
        ' The document search window gets the document, the from and to inventories 1 and 2, and
        ' the language.
        Assert.Contains($"window.open('SearchTranferOrRequestDocument.aspx?RequestFormID=TransferWithCostDocument&{doc}&selInvID=1&selToInvID=2&LangID=1", b.Html)
        b.PostBack("btnSearchRequestDocument")
        Assert.Contains($"window.open('SearchTranferOrRequestDocument.aspx?Action=4&RequestFormID=TransferWithCostDocument&{doc}", b.Html)
        b.PostBack("btnSearchMaterial")
        Assert.Contains($"window.open('SearchMaterials.aspx?Action=2&RequestFormID=TransferWithCostDocument&{doc}", b.Html)
        ' A link whose Action is not a number: the value goes into the window's URL encoded, not into the script.
        Dim other = New Browser().Open(Browser.PageUrl(1, 1, extra:="&Action=it's")).PostBack("btnSearchMaterial")
        Assert.Contains("window.open('SearchMaterials.aspx?Action=it%27s&RequestFormID=TransferWithCostDocument", other.Html)
        b.PostBack("btnPrint")
        Assert.Contains($"window.open('Report/CRReportTransferWithCostDocument.aspx?ViewRPT=1&{doc}", b.Html)
        ' With an invoice number the report opens with ViewRPT=2; without one it opens with
        ' ViewRPT=1.
        b.PostBack("btnPrint", New Dictionary(Of String, String) From {{"txtInvoice", "INV-1"}})
        Assert.Contains($"window.open('Report/CRReportTransferWithCostDocument.aspx?ViewRPT=2&{doc}", b.Html)
    End Sub

End Class
