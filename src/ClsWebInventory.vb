Imports System.Globalization
Imports System.Web.UI.HtmlControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    ''' <summary>
    ''' Filled only by ToShopList, where ProductLevelID takes an inventory's InventoryID and
    ''' ProductLevelName takes its InventoryName.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    ''' <summary>
    ''' GetPropertyValue fills the field from the first property row, and it stays 0 when that table
    ''' has no row.
    ''' </summary>
    Public Class PropertyValue_Data
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    ''' <summary>
    ''' Each date list of Shops.DropDownListDate puts one item with Value -1 and Text "--" first,
    ''' standing for no date.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    ''' <summary>
    ''' Staffs.StaffInfo fills all three fields: StaffID from its argument and the names from the
    ''' staff row.
    ''' </summary>
    Public Class Staff_Data
        Public StaffID As Integer
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    ''' <summary>
    ''' Documents.Status returns one of these per document status, pairing a status value with its
    ''' name.
    ''' </summary>
    Public Class ListItem_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    Public Class Documents
        ' The button disables itself when clicked; the postback that the button renders after this still runs.
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            ' Assigning through the Attributes indexer replaces any onclick script already set on
            ' the button.
            button.Attributes("onclick") = "this.disabled=true;"
        End Sub

        ' The names of the document statuses in the language.
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim names As String()
            ' Only langID 1 gives the English names; any other value, 0 included, gives the Thai
            ' ones.
            If langID = 1 Then
                names = {"Working", "Saved", "Approved", "Received", "Closed", "Cancelled"}
            Else
                names = {"กำลังทำ", "บันทึก", "อนุมัติ", "รับสินค้าแล้ว", "ปิดเอกสาร", "ยกเลิก"}
            End If
            ' Values pair with names by index, so both arrays must keep six entries in the same
            ' order; cancelled is 99, not 5, the same as StatusCancelled in
            ' POSInventoryPOROModule.
            Dim values As Integer() = {0, 1, 2, 3, 4, 99}
            Dim result As New List(Of ListItem_Data)
            For i = 0 To values.Length - 1
                result.Add(New ListItem_Data With {.Value = values(i), .Text = names(i)})
            Next
            Return result
        End Function

        ' The material's stock on hand at the shop, as rows of productid and qty in its base unit.
        Public Shared Function CreateDummyCurrentStockByMaterial(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromDate As Date, ByVal toDate As Date, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            ' A material with no materialstock row at the shop yields an empty table, not a row
            ' with qty 0.
            Return objDB.List("SELECT MaterialID AS productid, Qty AS qty FROM materialstock WHERE InventoryID=@p0 AND MaterialID=@p1", cnn, shopID, materialID)
        End Function
    End Class

    Public Class Shops
        Public Shared Sub ClearCurrentStaffAccessDocument(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal documentTypeID As Integer)
            ' A staffID of 0 makes @p0=0 true on every row, so the call clears the document type's
            ' rows for all staff, not just the rows with StaffID 0.
            objDB.Execute("DELETE FROM currentstaffaccessdocument WHERE (StaffID=@p0 OR @p0=0) AND DocumentTypeID=@p1", cnn, staffID, documentTypeID)
        End Sub

        ' The inventories that the staff role may open.
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal listShop As List(Of Shop_Data), ByRef resultText As String) As Boolean
            ' The caller's list is appended to, not cleared, so items already in it count toward
            ' the True result even when the query returns none.
            listShop.AddRange(GetInventoryView(objDB, cnn, 0, staffRoleID))
            If listShop.Count = 0 Then resultText = "No inventory for this staff role"
            ' resultText is set only when the list ends up empty.
            Return listShop.Count > 0
        End Function

        Public Shared Function GetPropertyValue(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection) As PropertyValue_Data
            Dim result As New PropertyValue_Data
            Dim dt As DataTable = objDB.List("SELECT PrintDefaultCystalOrPrintOtherCystal FROM property", cnn)
            If dt.Rows.Count > 0 Then result.PrintDefaultCystalOrPrintOtherCystal = CInt(dt.Rows(0)(0))
            Return result
        End Function

        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' DISTINCT is needed because staffroleinventory can hold several rows for one role and
            ' inventory, one per DocumentTypeID as ListInventoryName filters, and each would
            ' otherwise repeat the inventory.
            Return ToShopList(objDB.List("SELECT DISTINCT i.InventoryID, i.InventoryName FROM inventory i JOIN staffroleinventory r ON r.InventoryID=i.InventoryID WHERE r.StaffRoleID=@p0 ORDER BY i.InventoryID", cnn, staffRoleID))
        End Function

        ' The inventories other than the one that sends.
        Public Shared Function GetToInventoryView(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromInvID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' Every inventory except fromInvID is listed, in id order; this query does not join
            ' staffroleinventory as GetInventoryView does.
            Return ToShopList(objDB.List("SELECT InventoryID, InventoryName FROM inventory WHERE InventoryID<>@p0 ORDER BY InventoryID", cnn, fromInvID))
        End Function

        Private Shared Function ToShopList(ByVal dt As DataTable) As List(Of Shop_Data)
            Dim result As New List(Of Shop_Data)
            For Each row As DataRow In dt.Rows
                ' Columns are read by name, so any table passed here must have InventoryID and
                ' InventoryName columns.
                result.Add(New Shop_Data With {.ProductLevelID = CInt(row("InventoryID")), .ProductLevelName = CStr(row("InventoryName"))})
            Next
            Return result
        End Function

        ' The items of the date lists; -1 ("--") stands for no date.
        Public Class DropDownListDate
            Public Shared Function Year(ByVal langID As Integer, ByVal count As Integer) As List(Of DropDownListDate_Data)
                Dim result As List(Of DropDownListDate_Data) = NoDate()
                ' The list runs from count years before the current year to count years after it,
                ' 2*count+1 years in all; count 0 gives the current year alone and a negative
                ' count gives none. For a langID other than 1 the text is the Buddhist-era year,
                ' Value+543, while Value stays the Gregorian year.
                For y = Now.Year - count To Now.Year + count
                    result.Add(New DropDownListDate_Data With {.Value = y, .Text = CStr(If(langID = 1, y, y + 543))})
                Next
                Return result
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' InvariantCulture's MonthNames holds thirteen entries with an empty last one, and
                ' only the first twelve are used below.
                Dim names As String() = If(langID = 1, CultureInfo.InvariantCulture.DateTimeFormat.MonthNames,
                    {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"})
                Dim result As List(Of DropDownListDate_Data) = NoDate()
                For m = 1 To 12
                    ' Value is the month number from 1 to 12, so names(m - 1) takes the name from
                    ' the zero-based array.
                    result.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return result
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim result As List(Of DropDownListDate_Data) = NoDate()
                ' Days 1 to 31 are offered for every month, so a pair such as day 31 with month 2
                ' is not ruled out here.
                For d = 1 To 31
                    result.Add(New DropDownListDate_Data With {.Value = d, .Text = CStr(d)})
                Next
                Return result
            End Function

            Private Shared Function NoDate() As List(Of DropDownListDate_Data)
                ' Every list starts from this item, so the real dates begin at index 1.
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "--"}}
            End Function
        End Class
    End Class

    Public Class Staffs
        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByRef staff As Staff_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT StaffFirstName, StaffLastName FROM staff WHERE StaffID=@p0", cnn, staffID)
            ' When the staff row is missing, staff is left as it was passed in and only resultText
            ' is set.
            If dt.Rows.Count = 0 Then
                resultText = "Staff not found"
                Return False
            End If
            ' The names are read by position: column 0 is StaffFirstName and column 1 is
            ' StaffLastName, in the SELECT's order.
            staff = New Staff_Data With {.StaffID = staffID, .StaffFirstName = CStr(dt.Rows(0)(0)), .StaffLastName = CStr(dt.Rows(0)(1))}
            Return True
        End Function
    End Class

End Namespace
