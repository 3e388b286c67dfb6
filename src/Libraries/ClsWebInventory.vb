Imports POSMySQL.POSControl

Namespace ClsWebInventory

    ''' <summary>
    ''' A value and text pair for a list control; Documents.Status fills it with status codes and
    ''' their names.
    ''' </summary>
    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    ''' <summary>
    ''' One dropdown entry from Shops.DropDownListDate: Value -1 marks the "not set" first entry,
    ''' and any other value is the year, month or day number.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    ''' <summary>
    ''' ToShops fills this with an inventory despite the field names: ProductLevelID holds
    ''' InventoryID and ProductLevelName holds InventoryName.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class PropertyValue_Data
        ''' <summary>
        ''' The default 2 stays when the property table has no rows; otherwise GetPropertyValue
        ''' copies the first row's value over it.
        ''' </summary>
        Public AllowTranferWhenNoMaterialInStock As Integer = 2
    End Class

    Public Class Documents

        ' Purpose  : ปุ่มส่งข้อมูลได้ครั้งเดียวต่อการคลิก
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            ' Disables the button in the browser as soon as it is clicked. The assignment replaces
            ' any onclick script already set on the control.
            button.Attributes("onclick") = "this.disabled=true;"
        End Sub

        ' Purpose  : ชื่อสถานะเอกสาร 0 ใหม่, 1 กำลังทำงาน, 2 อนุมัติ, 3 เสร็จสิ้น, 4 ปิด, 99 ยกเลิก
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            ' Each row is a code, an English name and a Thai name. The codes are not contiguous,
            ' since 99 follows 4.
            Dim names(,) As Object = {{0, "New", "เอกสารใหม่"}, {1, "Working", "กำลังทำงาน"}, {2, "Approved", "อนุมัติแล้ว"},
                                      {3, "Finished", "เสร็จสิ้น"}, {4, "Closed", "ปิดเอกสาร"}, {99, "Cancelled", "ยกเลิก"}}
            Dim list As New List(Of ListItem_Data)
            For i As Integer = 0 To names.GetUpperBound(0)
                ' langID 2 selects the Thai column (index 2) and every other value selects the
                ' English one (index 1). List order follows the table rows.
                list.Add(New ListItem_Data With {.Value = CInt(names(i, 0)), .Text = CStr(names(i, If(langID = 2, 2, 1)))})
            Next
            Return list
        End Function

        ' Purpose  : ยอดคงเหลือ (หน่วยเล็กสุด) และต้นทุนของวัตถุดิบในช่วงวันที่ ของคลังหนึ่ง จากเอกสารที่อนุมัติแล้ว
        Public Shared Function CreateDummyEndingStockAddCostByMaterial(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal beginDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            ' Each line counts with the sign of its document type's MovementInStock, so with
            ' factors 1 and -1, lines of 10 and 4 small units net to 6. Only status 2 (approved)
            ' documents count. Dates are compared without time and both ends are inclusive.
            ' Because one ProductID is filtered, the result has one row or none.
            Return db.List("SELECT dd.ProductID AS productid, SUM(dd.UnitSmallAmount*t.MovementInStock) AS qty, SUM(dd.ProductNetPrice*t.MovementInStock) AS netprice " &
                           "FROM document d INNER JOIN docdetail dd ON d.DocumentID=dd.DocumentID AND d.ShopID=dd.ShopID " &
                           "INNER JOIN documenttype t ON d.DocumentTypeID=t.DocumentTypeID " &
                           "WHERE d.DocumentStatus=2 AND d.ShopID=@p0 AND d.DocumentDate>=@p1 AND d.DocumentDate<=@p2 AND dd.ProductID=@p3 " &
                           "GROUP BY dd.ProductID", cnn, shopID, beginDate.Date, endDate.Date, materialID)
        End Function

        Public Shared Function CreateDummyEndingStockByMaterial(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal beginDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal materialID As Integer) As DataTable
            ' Runs the same query and then drops the cost column, leaving productid and qty; the
            ' table is empty when the material had no approved movement in the range.
            Dim dt As DataTable = CreateDummyEndingStockAddCostByMaterial(db, cnn, beginDate, endDate, shopID, materialID)
            dt.Columns.Remove("netprice")
            Return dt
        End Function
    End Class

    Public Class Shops

        ' Purpose  : คลังเริ่มต้นของกลุ่มพนักงาน
        Public Shared Function InventoryDefault(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal list As List(Of Shop_Data), ByRef message As String) As Boolean
            ' Results are appended to the caller's list, and the count check covers the whole
            ' list, so entries already in it also make the call succeed. A role yields an entry
            ' only when its DefaultInventoryID matches an inventory row.
            list.AddRange(ToShops(db.List("SELECT i.InventoryID, i.InventoryName FROM inventory i INNER JOIN staffrole r ON i.InventoryID=r.DefaultInventoryID WHERE r.StaffRoleID=@p0", cnn, staffRoleID)))
            If list.Count = 0 Then message = "No default inventory for this staff role"
            Return list.Count > 0
        End Function

        Public Shared Function GetPropertyValue(ByVal db As CDBUtil, ByVal cnn As MySqlConnection) As PropertyValue_Data
            Dim setting As New PropertyValue_Data
            Dim dt As DataTable = db.List("SELECT AllowTranferWhenNoMaterialInStock FROM property", cnn)
            ' Only the first row of property is read.
            If dt.Rows.Count > 0 Then setting.AllowTranferWhenNoMaterialInStock = CInt(dt.Rows(0)(0))
            Return setting
        End Function

        ' Purpose  : คลังที่กลุ่มพนักงานใช้ได้
        Public Shared Function GetInventoryView(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal inventoryID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' Lists the inventories linked to the role through staffroleinventory, ordered by
            ' InventoryID.
            Return ToShops(db.List("SELECT i.InventoryID, i.InventoryName FROM inventory i INNER JOIN staffroleinventory s ON i.InventoryID=s.InventoryID WHERE s.StaffRoleID=@p0 ORDER BY i.InventoryID", cnn, staffRoleID))
        End Function

        ' Purpose  : คลังปลายทาง คือคลังอื่นทั้งหมด
        Public Shared Function GetToInventoryView(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal fromInventoryID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' Returns every inventory except the source one, so a transfer destination never
            ' equals its origin.
            Return ToShops(db.List("SELECT InventoryID, InventoryName FROM inventory WHERE InventoryID<>@p0 ORDER BY InventoryID", cnn, fromInventoryID))
        End Function

        Private Shared Function ToShops(ByVal dt As DataTable) As List(Of Shop_Data)
            ' The table needs InventoryID and InventoryName columns; an empty table gives an empty
            ' list.
            Return (From r As DataRow In dt.Rows Select New Shop_Data With {.ProductLevelID = CInt(r("InventoryID")), .ProductLevelName = r("InventoryName").ToString()}).ToList()
        End Function

        ' Purpose  : รายการ ปี / เดือน / วัน สำหรับ dropdown; รายการแรกค่า -1 คือไม่ระบุ
        Public Class DropDownListDate

            ''' <summary>
            ''' Values are Gregorian years from Now.Year minus years to Now.Year plus years,
            ''' inclusive, so years 1 with current year Y gives Y-1, Y and Y+1. For langID 2 the
            ''' text shows the Buddhist Era year (Y+543) while Value stays Gregorian. A negative
            ''' years leaves only the placeholder.
            ''' </summary>
            Public Shared Function Year(ByVal langID As Integer, ByVal years As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NotSet(langID, "Year", "ปี")
                For y As Integer = Now.Year - years To Now.Year + years
                    list.Add(New DropDownListDate_Data With {.Value = y, .Text = CStr(If(langID = 2, y + 543, y))})
                Next
                Return list
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NotSet(langID, "Month", "เดือน")
                ' Both arrays run January to December, so index m-1 maps month number m to its
                ' name.
                Dim names() As String = If(langID = 2,
                    {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"},
                    {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
                For m As Integer = 1 To 12
                    list.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return list
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NotSet(langID, "Day", "วัน")
                ' Always 1 to 31, whatever month is chosen; no day is dropped for shorter months.
                For d As Integer = 1 To 31
                    list.Add(New DropDownListDate_Data With {.Value = d, .Text = CStr(d)})
                Next
                Return list
            End Function

            Private Shared Function NotSet(ByVal langID As Integer, ByVal english As String, ByVal thai As String) As List(Of DropDownListDate_Data)
                ' Every list starts with this entry, with Value -1 and text such as "-- Year --",
                ' so a real selection is any value other than -1.
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "-- " & If(langID = 2, thai, english) & " --"}}
            End Function
        End Class
    End Class

    Public Class Staffs

        ''' <summary>
        ''' When no row matches, staffData is left as passed and resultText is set. On success, a
        ''' new Staff_Data built from the first row replaces it.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef resultText As String) As Boolean
            Dim dt As DataTable = db.List("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID=@p0", cnn, staffID)
            If dt.Rows.Count = 0 Then
                resultText = "Staff not found"
                Return False
            End If
            staffData = New Staff_Data With {.StaffFirstName = dt.Rows(0)("StaffFirstName").ToString(), .StaffLastName = dt.Rows(0)("StaffLastName").ToString()}
            Return True
        End Function
    End Class

End Namespace
