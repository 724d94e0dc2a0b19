Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' LoadDocumentDetail copies CanEditDocDetailOnlyAmount from the documenttype row joined to the
    ''' document.
    ''' </summary>
    Public Class DocumentTypeProperty_Data
        Public CanEditDocDetailOnlyAmount As Integer
    End Class

    ''' <summary>
    ''' LoadDocumentDetail adds every loaded line into these totals; GrandTotal adds a line's VAT
    ''' only for VAT kind 2, since kind 1 VAT already sits inside MaterialNetPrice.
    ''' </summary>
    Public Class DocSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
        Public GrandTotal As Decimal
    End Class

    ''' <summary>
    ''' One docdetail row with MaterialCode, MaterialName and UnitName joined in; Amount is counted
    ''' in the line's own unit, and BaseAmount turns it into the material's base unit.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public DiscountAmount As Decimal
        Public DiscountPercent As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialVATType As Integer
        Public MaterialNetPrice As Decimal
        Public MaterialVAT As Decimal
        Public ExtraText1 As String = ""
    End Class

    ' A new Document_Data means "no document".
    Public Class Document_Data
        ''' <summary>
        ''' DocumentID and DocumentShopID together pick the document row, and every query here
        ''' filters on both.
        ''' </summary>
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeID As Integer
        Public DocumentTypeName As String = ""
        ''' <summary>
        ''' This object is created with each Document_Data, so a fresh one never holds Nothing here.
        ''' </summary>
        Public DocumentTypeProperty As New DocumentTypeProperty_Data
        Public DocumentNumber As String = ""
        ''' <summary>
        ''' -1 lies outside the status values 0, 1, 2 and 99, so a fresh Document_Data reads as no
        ''' document until LoadDocumentDetail overwrites it.
        ''' </summary>
        Public DocumentStatus As Integer = -1
        Public DocumentInventoryID As Integer
        Public DocumentToInventoryID As Integer
        Public DocumentDate As Date
        ''' <summary>
        ''' Left at the Date default when the row's DueDate is NULL;
        ''' SaveTransferOrRequestDocumentDataIntoDB turns that default back into NULL, so a missing
        ''' due date survives a load and a save.
        ''' </summary>
        Public DueDate As Date
        Public DocumentNote As String = ""
        Public DocumentRefNumber As String = ""
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        ''' <summary>
        ''' Filled from the ApproveStaffID column.
        ''' </summary>
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' LoadDocumentDetail fills a fresh Document_Data each time, so lines from an earlier load
        ''' don't build up here.
        ''' </summary>
        Public DocDetailList As New List(Of DocDetail_Data)
        Public DocSummary As New DocSummary_Data
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String = ""
    End Class

    ''' <summary>
    ''' Material_GetMaterialByCode sets AddAmount to 1 for each match.
    ''' </summary>
    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        Public MaterialTaxType As Integer
        Public AddAmount As Decimal
    End Class

    ''' <summary>
    ''' UnitLargeID and UnitLargeName hold the materialunit row's UnitID and UnitName.
    ''' </summary>
    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Both amounts are in the material's base unit: TransferAmount sums the lines through
    ''' BaseAmount, and CurrentAmount is the stock at the sending inventory.
    ''' </summary>
    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public TransferAmount As Decimal
        Public CurrentAmount As Decimal
    End Class

    ' The transfer document and its lines, for one staff at one inventory.
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' These values match the ones Documents.Status names: 0 working, 1 saved, 2 approved and
        ''' 99 cancelled.
        ''' </summary>
        Private Const StatusNew As Integer = 0
        Private Const StatusSaved As Integer = 1
        Private Const StatusApproved As Integer = 2
        Private Const StatusCancelled As Integer = 99
        ' A line's amount in its material's base unit.
        Private Const BaseAmount As String = "d.Amount*u.UnitSmallRatio/u.UnitLargeRatio"

        ''' <summary>
        ''' Set once by the constructor and used by every query of the class.
        ''' </summary>
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection
        ''' <summary>
        ''' Stamped into the insert, update, approve and cancel staff columns;
        ''' SearchWorkingDocumentForThisStaff takes its own staffID parameter, which hides this
        ''' field.
        ''' </summary>
        Private staffID As Integer
        ''' <summary>
        ''' Only SearchWorkingDocumentForThisStaff reads this field; the other methods take the shop
        ''' from a parameter or from docData.
        ''' </summary>
        Private inventoryID As Integer

        ''' <summary>
        ''' Each flag is False unless the staff's role holds 1 in its column; with no staff row all
        ''' three stay False.
        ''' </summary>
        Public StaffCanPODocument As Boolean
        Public StaffCanApproveDocument As Boolean
        Public StaffCanCancelDocument As Boolean

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            ' The constructor queries at once, so the connection must be usable before New is
            ' called; columns are read by position in the SELECT's order.
            Dim dt As DataTable = objDB.List("SELECT r.CanCreateDocument, r.CanApproveDocument, r.CanCancelDocument FROM staff s JOIN staffrole r ON r.StaffRoleID=s.StaffRoleID WHERE s.StaffID=@p0", objCnn, staffID)
            If dt.Rows.Count > 0 Then
                StaffCanPODocument = CInt(dt.Rows(0)(0)) = 1
                StaffCanApproveDocument = CInt(dt.Rows(0)(1)) = 1
                StaffCanCancelDocument = CInt(dt.Rows(0)(2)) = 1
            End If
        End Sub

#Region "Inventories"
        ' The inventories in which the staff role may open the document type.
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByVal listInv As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            ' Always returns True; rows are appended after any already in listInv, and no match
            ' leaves it unchanged.
            FillInventories(listInv, objDB.List("SELECT i.InventoryID, i.InventoryName FROM inventory i JOIN staffroleinventory r ON r.InventoryID=i.InventoryID WHERE r.StaffRoleID=@p0 AND r.DocumentTypeID=@p1 ORDER BY i.InventoryID", objCnn, staffRoleID, documentTypeID))
            Return True
        End Function

        ' The inventories that the inventory may send to with the document type.
        Public Function ListInventoryViewForSelectInventory(ByVal fromInventoryID As Integer, ByVal documentTypeID As Integer, ByVal listInv As List(Of ListInventory_Data), ByRef resultText As String) As Boolean
            ' inventoryview holds, per document type, the ToInventoryID values that an InventoryID
            ' may send to.
            FillInventories(listInv, objDB.List("SELECT i.InventoryID, i.InventoryName FROM inventory i JOIN inventoryview v ON v.ToInventoryID=i.InventoryID WHERE v.InventoryID=@p0 AND v.DocumentTypeID=@p1 ORDER BY i.InventoryID", objCnn, fromInventoryID, documentTypeID))
            Return True
        End Function

        Private Sub FillInventories(ByVal listInv As List(Of ListInventory_Data), ByVal dt As DataTable)
            For Each row As DataRow In dt.Rows
                ' Columns are read by position, so each query passed in must select the id first
                ' and the name second.
                listInv.Add(New ListInventory_Data With {.InventoryID = CInt(row(0)), .InventoryName = CStr(row(1))})
            Next
        End Sub
#End Region

#Region "Document"
        ' A new numbered document of the type at the inventory.
        Public Function NewTransferDocument(ByVal documentTypeID As Integer, ByVal inventoryID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The inventoryID parameter hides the field and becomes both the document's ShopID and
            ' its InventoryID; the document starts new, with no destination and no reference.
            Dim documentID As Integer = InsertDocument(documentTypeID, inventoryID, StatusNew, 0, 0, 0)
            ' The document is read back so that docData carries its number, date and type as
            ' stored.
            Return LoadDocumentDetail(documentID, inventoryID, False, 0, 0, docData, resultText)
        End Function

        ' A new saved document of the type that sends the lines of the request document to the inventory that asked for them.
        Public Function NewTransferDocument(ByVal documentTypeID As Integer, ByVal inventoryID As Integer, ByVal requestDocumentID As Integer, ByVal requestShopID As Integer, ByVal requestStatus As Integer, ByVal refDocumentShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The request must match its id, shop and exact status; otherwise nothing is inserted.
            Dim request As DataTable = objDB.List("SELECT InventoryID FROM document WHERE DocumentID=@p0 AND ShopID=@p1 AND DocumentStatus=@p2", objCnn, requestDocumentID, requestShopID, requestStatus)
            If request.Rows.Count = 0 Then
                resultText = "Request document not found"
                Return False
            End If
            ' The request's InventoryID becomes ToInventoryID, so the new document sends to the
            ' inventory that asked; it starts saved rather than new and records the request as its
            ' reference.
            Dim documentID As Integer = InsertDocument(documentTypeID, inventoryID, StatusSaved, CInt(request.Rows(0)(0)), requestDocumentID, requestShopID)
            ' Lines are copied with their stored prices, discounts and VAT, not recalculated at
            ' the current VAT rate; ORDER BY makes the copies go in following the request's line
            ' order.
            objDB.Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialVATType, MaterialNetPrice, MaterialVAT, ExtraText1) " &
                          "SELECT @p0, @p1, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialVATType, MaterialNetPrice, MaterialVAT, ExtraText1 FROM docdetail WHERE DocumentID=@p2 AND ShopID=@p3 ORDER BY DocDetailID",
                          objCnn, documentID, inventoryID, requestDocumentID, requestShopID)
            Return LoadDocumentDetail(documentID, inventoryID, False, 0, 0, docData, resultText)
        End Function

        Private Function InsertDocument(ByVal documentTypeID As Integer, ByVal shopID As Integer, ByVal status As Integer, ByVal toInventoryID As Integer, ByVal refDocumentID As Integer, ByVal refShopID As Integer) As Integer
            ' Both numbers are per shop: the id is the shop's highest DocumentID plus one, and the
            ' number is the highest DocumentNumber of this type plus one, with other types
            ' counting as 0. With ids up to 7 and type numbers up to 4, the new document gets id 8
            ' and number 5; an empty shop gets 1 and 1.
            Dim dt As DataTable = objDB.List("SELECT IFNULL(MAX(DocumentID),0)+1, IFNULL(MAX(IF(DocumentTypeID=@p1,DocumentNumber,0)),0)+1 FROM document WHERE ShopID=@p0", objCnn, shopID, documentTypeID)
            Dim documentID As Integer = CInt(dt.Rows(0)(0))
            ' @p1 fills both ShopID and InventoryID; the date is the server's CURDATE() and the
            ' insert time is NOW().
            objDB.Execute("INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentStatus, InventoryID, ToInventoryID, DocumentDate, RefDocumentID, RefDocumentShopID, InsertStaffID, InsertDate) " &
                          "VALUES (@p0, @p1, @p2, @p3, @p4, @p1, @p5, CURDATE(), @p6, @p7, @p8, NOW())",
                          objCnn, documentID, shopID, documentTypeID, CInt(dt.Rows(0)(1)), status, toInventoryID, refDocumentID, refShopID, staffID)
            Return documentID
        End Function

        ' The staff's open (new or saved) document of the type at this inventory, if any.
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef foundDocument As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The staff parameter, not the field, picks the documents, while the shop is the field
            ' inventoryID. The latest by UpdateDate wins, or by InsertDate when UpdateDate is
            ' NULL, and the higher DocumentID breaks ties.
            Dim dt As DataTable = objDB.List("SELECT DocumentID, ShopID FROM document WHERE InsertStaffID=@p0 AND DocumentTypeID=@p1 AND ShopID=@p2 AND DocumentStatus IN (@p3,@p4) ORDER BY IFNULL(UpdateDate, InsertDate) DESC, DocumentID DESC LIMIT 1", objCnn, staffID, documentTypeID, inventoryID, StatusNew, StatusSaved)
            foundDocument = dt.Rows.Count > 0
            If Not foundDocument Then
                ' Finding no open document still counts as success: the method returns True with
                ' foundDocument False and an empty Document_Data.
                docData = New Document_Data
                Return True
            End If
            Return LoadDocumentDetail(CInt(dt.Rows(0)(0)), CInt(dt.Rows(0)(1)), False, 0, 0, docData, resultText)
        End Function

        ' The header, the type, the lines with their material and unit and the totals of the document.
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal forUpdate As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' The join with documenttype is an inner one, so a document without a documenttype row
            ' is reported as not found.
            Dim dt As DataTable = objDB.List("SELECT d.*, t.DocumentTypeName, t.CanEditDocDetailOnlyAmount FROM document d JOIN documenttype t ON t.DocumentTypeID=d.DocumentTypeID WHERE d.DocumentID=@p0 AND d.ShopID=@p1", objCnn, documentID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Document not found"
                ' On failure, docData keeps the object it was passed.
                Return False
            End If
            Dim row As DataRow = dt.Rows(0)
            ' docData is rebound to a new object, so the caller's reference changes and any lines
            ' from before are dropped.
            docData = New Document_Data
            docData.DocumentID = documentID
            docData.DocumentShopID = shopID
            docData.DocumentTypeID = CInt(row("DocumentTypeID"))
            docData.DocumentTypeName = CStr(row("DocumentTypeName"))
            docData.DocumentTypeProperty.CanEditDocDetailOnlyAmount = CInt(row("CanEditDocDetailOnlyAmount"))
            docData.DocumentNumber = CStr(row("DocumentNumber"))
            docData.DocumentStatus = CInt(row("DocumentStatus"))
            docData.DocumentInventoryID = CInt(row("InventoryID"))
            docData.DocumentToInventoryID = CInt(row("ToInventoryID"))
            docData.DocumentDate = CDate(row("DocumentDate"))
            If Not IsDBNull(row("DueDate")) Then docData.DueDate = CDate(row("DueDate"))
            docData.DocumentNote = CStr(row("DocumentNote"))
            docData.DocumentRefNumber = CStr(row("DocumentRefNumber"))
            docData.InsertStaffID = CInt(row("InsertStaffID"))
            docData.UpdateStaffID = CInt(row("UpdateStaffID"))
            docData.ApproveDocStaffID = CInt(row("ApproveStaffID"))
            docData.CancelStaffID = CInt(row("CancelStaffID"))

            ' Inner joins leave out any line whose material or unit row is missing, both from the
            ' list and from the totals.
            Dim lines As DataTable = objDB.List("SELECT d.*, m.MaterialCode, m.MaterialName, u.UnitName FROM docdetail d JOIN material m ON m.MaterialID=d.MaterialID JOIN materialunit u ON u.UnitID=d.UnitID WHERE d.DocumentID=@p0 AND d.ShopID=@p1 ORDER BY d.DocDetailID", objCnn, documentID, shopID)
            For Each line As DataRow In lines.Rows
                Dim detail As New DocDetail_Data With {
                    .DocDetailID = CInt(line("DocDetailID")), .MaterialID = CInt(line("MaterialID")),
                    .MaterialCode = CStr(line("MaterialCode")), .MaterialName = CStr(line("MaterialName")),
                    .UnitID = CInt(line("UnitID")), .UnitName = CStr(line("UnitName")),
                    .Amount = CDec(line("Amount")), .PricePerUnit = CDec(line("PricePerUnit")),
                    .DiscountAmount = CDec(line("DiscountAmount")), .DiscountPercent = CDec(line("DiscountPercent")),
                    .MaterialDiscount = CDec(line("MaterialDiscount")), .MaterialVATType = CInt(line("MaterialVATType")),
                    .MaterialNetPrice = CDec(line("MaterialNetPrice")), .MaterialVAT = CDec(line("MaterialVAT")),
                    .ExtraText1 = CStr(line("ExtraText1"))}
                docData.DocDetailList.Add(detail)
                With docData.DocSummary
                    ' A kind 2 line of 2 at 50 with 10 off, at rate 7, adds SubTotal 100, Discount
                    ' 10, NetPrice 90, TotalVAT 6.30 and GrandTotal 96.30; as kind 1 it would add
                    ' VAT 5.89 to TotalVAT but only 90 to GrandTotal.
                    .SubTotal += detail.Amount * detail.PricePerUnit
                    .Discount += detail.MaterialDiscount
                    .NetPrice += detail.MaterialNetPrice
                    .TotalVAT += detail.MaterialVAT
                    .GrandTotal += detail.MaterialNetPrice + If(detail.MaterialVATType = 2, detail.MaterialVAT, 0D)
                End With
            Next
            Return True
        End Function

        ' Stores the header; a new document becomes saved. A due date of Nothing is no due date.
        Public Function SaveTransferOrRequestDocumentDataIntoDB(ByRef docData As Document_Data, ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal documentDate As Date, ByVal note As String, ByVal dueDate As Date, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            ' Parameters bind by position in the argument list, starting with @p0. DocumentStatus
            ' turns 0 into 1 and leaves any other status as it is, and UpdateDate is what
            ' SearchWorkingDocumentForThisStaff sorts by.
            objDB.Execute("UPDATE document SET InventoryID=@p2, ToInventoryID=@p3, DocumentDate=@p4, DueDate=@p5, DocumentNote=@p6, DocumentRefNumber=@p7, DocumentStatus=IF(DocumentStatus=@p9,@p10,DocumentStatus), UpdateStaffID=@p8, UpdateDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1",
                          objCnn, docData.DocumentID, docData.DocumentShopID, inventoryID, toInventoryID, documentDate, If(dueDate = Nothing, CObj(DBNull.Value), dueDate), note, invoiceNo, staffID, StatusNew, StatusSaved)
            ' Re-reads the row so that docData shows the new status and the stored values.
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ' Drops a new document; cancels any other, taking back the stock that an approved one moved.
        Public Function CancelDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' A new document is removed outright, its lines before its header, and docData becomes
            ' an empty Document_Data; True is returned without a reload.
            If docData.DocumentStatus = StatusNew Then
                objDB.Execute("DELETE FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1", objCnn, docData.DocumentID, docData.DocumentShopID)
                objDB.Execute("DELETE FROM document WHERE DocumentID=@p0 AND ShopID=@p1", objCnn, docData.DocumentID, docData.DocumentShopID)
                docData = New Document_Data
                Return True
            End If
            ' Only an approved document has moved stock, so only it moves the stock back, from the
            ' destination to the source; a saved one is just marked cancelled.
            If docData.DocumentStatus = StatusApproved Then
                MoveStock(docData, docData.DocumentToInventoryID, docData.DocumentInventoryID)
            End If
            ' The row stays in place with status 99, and CancelStaffID and CancelDate record who
            ' cancelled it and when.
            objDB.Execute("UPDATE document SET DocumentStatus=@p2, CancelStaffID=@p3, CancelDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1", objCnn, docData.DocumentID, docData.DocumentShopID, StatusCancelled, staffID)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function
#End Region

#Region "Approve"
        ' A document dated after today can't be approved yet; otherwise it is approved with its own date.
        Public Function Document_CheckValidDateForApproveDocument(ByVal docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
            ' A document dated today passes and only later dates fail; newDocumentDate is set only
            ' on success.
            If docData.DocumentDate > Date.Today Then
                resultText = "The document date is after today"
                Return False
            End If
            ' The approval date is the document's own date, and ApproveTransferDocumentData writes
            ' the date it is given into DocumentDate.
            newDocumentDate = docData.DocumentDate
            Return True
        End Function

        ' Whether the from-inventory holds each material that the lines send; the short ones go into the list.
        Public Function CheckMaterialInStockEnoughForTransferDocument(ByVal docData As Document_Data, ByRef listShort As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            ' Lines of one material are summed in base units. MAX lifts the material's stock value
            ' into the grouped row, IFNULL counts a missing stock row as 0, and HAVING keeps only
            ' the short materials. For example, 1 box of 12 plus 5 pieces sends 17, so a stock of
            ' 10 is listed with 17 and 10.
            Dim dt As DataTable = objDB.List("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, SUM(" & BaseAmount & ") AS TransferAmount, IFNULL(MAX(s.Qty),0) AS CurrentAmount " &
                                             "FROM docdetail d JOIN material m ON m.MaterialID=d.MaterialID JOIN materialunit u ON u.UnitID=d.UnitID LEFT JOIN materialstock s ON s.MaterialID=d.MaterialID AND s.InventoryID=@p2 " &
                                             "WHERE d.DocumentID=@p0 AND d.ShopID=@p1 GROUP BY m.MaterialID, m.MaterialCode, m.MaterialName HAVING TransferAmount > CurrentAmount",
                                             objCnn, docData.DocumentID, docData.DocumentShopID, docData.DocumentInventoryID)
            For Each row As DataRow In dt.Rows
                ' Rows are appended, so listShort must be a list rather than Nothing, and it keeps
                ' any items it already had.
                listShort.Add(New MaterialTransferAndCurrentAmount_Data With {.MaterialID = CInt(row(0)), .MaterialCode = CStr(row(1)), .MaterialName = CStr(row(2)), .TransferAmount = CDec(row(3)), .CurrentAmount = CDec(row(4))})
            Next
            ' True when no material is short; a document without lines also gives True.
            Return dt.Rows.Count = 0
        End Function

        ' Approves the document on the date and moves its stock from the one inventory to the other.
        Public Function ApproveTransferDocumentData(ByRef docData As Document_Data, ByVal approveDate As Date, ByRef resultText As String) As Boolean
            ' Stock moves before the status changes, and the whole amount is moved whatever the
            ' stock holds; CheckMaterialInStockEnoughForTransferDocument is the separate check for
            ' shortage.
            MoveStock(docData, docData.DocumentInventoryID, docData.DocumentToInventoryID)
            objDB.Execute("UPDATE document SET DocumentStatus=@p2, DocumentDate=@p3, ApproveStaffID=@p4, ApproveDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1", objCnn, docData.DocumentID, docData.DocumentShopID, StatusApproved, approveDate, staffID)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Private Sub MoveStock(ByVal docData As Document_Data, ByVal fromInventoryID As Integer, ByVal toInventoryID As Integer)
            ' One row per material, with Qty equal to the sign @p3 times the base-unit sum. ON
            ' DUPLICATE KEY adds it to the existing row through VALUES(Qty), and a material with
            ' no row yet gets a new one, which for the sender starts negative. The adding path
            ' relies on a unique key covering InventoryID and MaterialID in materialstock.
            Dim sql As String = "INSERT INTO materialstock (InventoryID, MaterialID, Qty) SELECT @p2, d.MaterialID, @p3*SUM(" & BaseAmount & ") FROM docdetail d JOIN materialunit u ON u.UnitID=d.UnitID " &
                                "WHERE d.DocumentID=@p0 AND d.ShopID=@p1 GROUP BY d.MaterialID ON DUPLICATE KEY UPDATE Qty=Qty+VALUES(Qty)"
            ' With 24 base units, the sender first gets -24 added and then the receiver gets 24;
            ' CancelDocument swaps the inventories to undo this.
            objDB.Execute(sql, objCnn, docData.DocumentID, docData.DocumentShopID, fromInventoryID, -1)
            objDB.Execute(sql, objCnn, docData.DocumentID, docData.DocumentShopID, toInventoryID, 1)
        End Sub
#End Region

#Region "Material lines"
        ' The material with the code; a new line starts with one of it.
        Public Function Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As Document_Data, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            ' The code is trimmed and Nothing counts as "", so padded input still matches; every
            ' material with that code is added.
            Dim dt As DataTable = objDB.List("SELECT MaterialID, MaterialName, MaterialTaxType FROM material WHERE MaterialCode=@p0", objCnn, If(materialCode, "").Trim())
            For Each row As DataRow In dt.Rows
                materialList.Add(New ListMaterialDetail_Data With {.MaterialID = CInt(row(0)), .MaterialName = CStr(row(1)), .MaterialTaxType = CInt(row(2)), .AddAmount = 1})
            Next
            ' resultText is set only when nothing matched.
            If dt.Rows.Count = 0 Then resultText = "Material not found"
            Return dt.Rows.Count > 0
        End Function

        ' The material's units with their ratios to its base unit, prices and the default one.
        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal onlyDefault As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim result As New List(Of MaterialUnitForDocDetail_Data)
            Dim dt As DataTable = objDB.List("SELECT UnitID, UnitName, UnitLargeRatio, UnitSmallRatio, DefaultPrice, IsDefault FROM materialunit WHERE MaterialID=@p0 ORDER BY UnitID", objCnn, materialID)
            For Each row As DataRow In dt.Rows
                ' VB's Not binds tighter than Or, so the test reads (Not onlyDefault) Or
                ' IsDefault=1: False keeps every unit and True keeps only the default ones.
                If Not onlyDefault Or CInt(row(5)) = 1 Then
                    ' UnitLargeID takes the unit's UnitID, and the ratios are the ones BaseAmount
                    ' uses.
                    result.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = CInt(row(0)), .UnitLargeName = CStr(row(1)), .UnitLargeRatio = CDec(row(2)), .UnitSmallRatio = CDec(row(3)), .DefaultPrice = CDec(row(4)), .IsDefault = CInt(row(5)) = 1})
                End If
            Next
            Return result
        End Function

        ' The line's total: amount times price less the discount; VAT kind 2 (V) adds the VAT to it.
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discount As Decimal, ByVal isPercent As Boolean, ByVal vatType As Integer) As Decimal
            Dim netPrice, vat As Decimal
            ' isPercent sends the discount as a percent with a zero amount, or the reverse. For
            ' amount 3 at 10 with 10 percent off, kind 2 at rate 7: total 30, discount 3, net 27,
            ' VAT 1.89, result 28.89; as kind 1 the result is 27.
            CalculateLine(amount, price, If(isPercent, 0D, discount), If(isPercent, discount, 0D), vatType, 0D, netPrice, vat)
            Return netPrice + If(vatType = 2, vat, 0D)
        End Function

        ' VAT kinds: 0 (N) none, 1 (E) included in the net price, 2 (V) added to the net price.
        Private Sub CalculateLine(ByVal amount As Decimal, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef discount As Decimal, ByRef netPrice As Decimal, ByRef vat As Decimal)
            Dim total As Decimal = amount * price
            ' A percent above 0 wins over the amount; the percent discount is rounded to two
            ' places, while the amount is taken as given.
            discount = If(discountPercent > 0, Math.Round(total * discountPercent / 100, 2), discountAmount)
            netPrice = total - discount
            ' The VAT rate is read from the first property row on each call, so that row must
            ' exist.
            Dim rate As Decimal = CDec(objDB.List("SELECT VATRate FROM property", objCnn).Rows(0)(0))
            Select Case vatType
                Case 1
                    ' Kind 1 takes the VAT out of a price that already holds it: 107 at rate 7
                    ' gives 7.00. Math.Round rounds half to even by default, so 0.125 becomes
                    ' 0.12.
                    vat = Math.Round(netPrice * rate / (100 + rate), 2)
                Case 2
                    ' Kind 2 puts the VAT on top: 100 at rate 7 gives 7.00.
                    vat = Math.Round(netPrice * rate / 100, 2)
                Case Else
                    vat = 0
            End Select
        End Sub

        Public Function AddDocDetailForRODocument(ByVal docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer,
                                                  ByVal remark As String, ByVal extraValue As Decimal, ByVal extraNumber1 As Integer, ByVal extraNumber2 As Integer, ByVal extraNumber3 As Integer, ByVal extraNumber4 As Integer, ByVal extraNumber5 As Integer, ByVal extraNumber6 As Integer,
                                                  ByVal extraText1 As String, ByVal extraText2 As String, ByVal extraText3 As String, ByVal extraText4 As String, ByVal extraText5 As String, ByRef resultText As String) As Boolean
            ' A DocDetailID of 0 makes SaveLine insert; resultText is never set and the result is
            ' always True.
            Return SaveLine(0, docData, materialID, amount, unitID, price, discountAmount, discountPercent, vatType, extraText1)
        End Function

        ' Updates the line at the index of the document's line list.
        Public Function UpdateDocDetailForRODocument(ByVal docData As Document_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer,
                                                     ByVal extraValue1 As Decimal, ByVal extraValue2 As Decimal, ByVal extraValue3 As Decimal, ByVal extraValue4 As Decimal, ByVal extraValue5 As Decimal, ByVal extraValue6 As Decimal, ByVal extraValue7 As Decimal, ByVal extraValue8 As Decimal,
                                                     ByVal extraText1 As String, ByVal extraText2 As String, ByVal extraText3 As String, ByVal extraText4 As String, ByVal extraText5 As String, ByRef resultText As String) As Boolean
            ' The index refers to docData's list as last loaded, so docData must reflect the lines
            ' in the database.
            If indexList < 0 Or indexList >= docData.DocDetailList.Count Then
                resultText = "Line not found"
                Return False
            End If
            ' The line is picked by its DocDetailID, so list order matters only for finding it.
            Return SaveLine(docData.DocDetailList(indexList).DocDetailID, docData, materialID, amount, unitID, price, discountAmount, discountPercent, vatType, extraText1)
        End Function

        Private Function SaveLine(ByVal docDetailID As Integer, ByVal docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal extraText1 As String) As Boolean
            Dim discount, netPrice, vat As Decimal
            CalculateLine(amount, price, discountAmount, discountPercent, vatType, discount, netPrice, vat)
            ' The array binds to @p0 through @p13 by position: the insert uses @p0 to @p12, and
            ' the update also needs @p13 for the line id. Both raw discount inputs are stored, and
            ' MaterialDiscount holds the discount that CalculateLine derived.
            Dim values As Object() = {docData.DocumentID, docData.DocumentShopID, materialID, unitID, amount, price, discountAmount, discountPercent, discount, vatType, netPrice, vat, extraText1, docDetailID}
            If docDetailID = 0 Then
                objDB.Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialVATType, MaterialNetPrice, MaterialVAT, ExtraText1) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)", objCnn, values)
            Else
                ' The WHERE ties the line to this document and shop, so a DocDetailID from another
                ' document changes nothing.
                objDB.Execute("UPDATE docdetail SET MaterialID=@p2, UnitID=@p3, Amount=@p4, PricePerUnit=@p5, DiscountAmount=@p6, DiscountPercent=@p7, MaterialDiscount=@p8, MaterialVATType=@p9, MaterialNetPrice=@p10, MaterialVAT=@p11, ExtraText1=@p12 WHERE DocDetailID=@p13 AND DocumentID=@p0 AND ShopID=@p1", objCnn, values)
            End If
            ' docData is not reloaded here, so its lines and totals are stale until
            ' LoadDocumentDetail runs.
            Return True
        End Function

        Public Function DeleteDocDetail(ByVal docDetailID As Integer(), ByVal docData As Document_Data, ByRef resultText As String) As Boolean
            ' Each id is deleted only within this document and shop, and an empty array deletes
            ' nothing but still returns True; docData's list keeps the removed lines until it is
            ' reloaded.
            For Each id In docDetailID
                objDB.Execute("DELETE FROM docdetail WHERE DocDetailID=@p0 AND DocumentID=@p1 AND ShopID=@p2", objCnn, id, docData.DocumentID, docData.DocumentShopID)
            Next
            Return True
        End Function
#End Region

    End Class

End Namespace
