Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' Holds the header of one document plus its lines. LoadDocumentDetail assigns a new instance
    ''' to the ByRef argument each time, so the object passed in is replaced rather than updated.
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        Public DocumentDate As Date
        Public DueDate As Date
        Public DocumentNote As String = ""
        Public DocumentStatus As Integer = -1                   '-- -1 ไม่มีเอกสาร
        Public DocumentInventoryID As Integer
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' LoadDocumentDetail fills this in DocDetailID order, and UpdateDocDetailForRODocument
        ''' addresses lines by their position here.
        ''' </summary>
        Public DocDetailList As New List(Of DocDetail_Data)
    End Class

    ''' <summary>
    ''' One document line as read back: Amount is in the line's own unit, and MaterialNetPrice is
    ''' the stored net price after discount.
    ''' </summary>
    Public Class DocDetail_Data
        Public DocDetailID As Integer
        Public AdjustLinkGroup As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public Amount As Decimal
        Public MaterialNetPrice As Decimal
        Public UnitID As Integer
        Public UnitName As String = ""
        Public ExtraText1 As String = ""
        Public ExtraText2 As String = ""
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        Public AddAmount As Decimal
    End Class

    Public Class ListInventory_Data
        Public InventoryID As Integer
        Public InventoryName As String = ""
    End Class

    ''' <summary>
    ''' Holds one materialunit row; the UnitLarge fields hold the unit's own ID and name for every
    ''' unit. SaveDocDetail derives the small-unit factor as UnitSmallRatio divided by
    ''' UnitLargeRatio.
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
    ''' Describes a material whose stock falls short; CurrentAmount is the net approved movement
    ''' found, in smallest units.
    ''' </summary>
    Public Class MaterialTransferAndCurrentAmount_Data
        Public MaterialID As Integer
        Public CurrentAmount As Decimal
    End Class

    ' Purpose  : เอกสารคลังสินค้า: สร้าง บันทึก อนุมัติ ยกเลิก และรายการสินค้าในเอกสาร
    Public Class POSInventoryPOROModule
        Private ReadOnly db As CDBUtil
        Private ReadOnly cnn As MySqlConnection
        Private ReadOnly staffID As Integer
        Private ReadOnly staffRoleID As Integer
        Private ReadOnly inventoryID As Integer
        Private ReadOnly canPO, canApprove, canCancel As Boolean

        Public Sub New(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.db = db
            Me.cnn = cnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            ' The role and permission flags come from the staff's role. When the staff ID has no
            ' row, they stay at 0 and False.
            Dim dt As DataTable = db.List("SELECT r.StaffRoleID, r.CanPODocument, r.CanApproveDocument, r.CanCancelDocument FROM staffs s INNER JOIN staffrole r ON s.StaffRoleID=r.StaffRoleID WHERE s.StaffID=@p0", cnn, staffID)
            If dt.Rows.Count > 0 Then
                staffRoleID = CInt(dt.Rows(0)("StaffRoleID"))
                canPO = CBool(dt.Rows(0)("CanPODocument"))
                canApprove = CBool(dt.Rows(0)("CanApproveDocument"))
                canCancel = CBool(dt.Rows(0)("CanCancelDocument"))
            End If
        End Sub

        Public ReadOnly Property StaffCanPODocument As Boolean
            Get
                ' Loaded once in the constructor; the flag keeps that value for the life of the
                ' object.
                Return canPO
            End Get
        End Property

        Public ReadOnly Property StaffCanApproveDocument As Boolean
            Get
                Return canApprove
            End Get
        End Property

        Public ReadOnly Property StaffCanCancelDocument As Boolean
            Get
                Return canCancel
            End Get
        End Property

        '--คลังสินค้า
        Public Function ListInventoryName(ByVal staffRoleID As Integer, ByVal documentTypeID As Integer, ByVal list As List(Of ListInventory_Data), ByRef errorMessage As String) As Boolean
            ' Uses the role passed in, not the one loaded in the constructor. Results are appended
            ' to list, and the call always returns True, leaving errorMessage untouched.
            list.AddRange(ToInventories(ClsWebInventory.Shops.GetInventoryView(db, cnn, inventoryID, staffRoleID)))
            Return True
        End Function

        Public Function ListInventoryViewForSelectInventory(ByVal fromInventoryID As Integer, ByVal documentTypeID As Integer, ByVal list As List(Of ListInventory_Data), ByRef errorMessage As String) As Boolean
            ' Passes on the role loaded in the constructor; the list receives every inventory
            ' except fromInventoryID.
            list.AddRange(ToInventories(ClsWebInventory.Shops.GetToInventoryView(db, cnn, fromInventoryID, staffRoleID)))
            Return True
        End Function

        Private Shared Function ToInventories(ByVal shops As List(Of ClsWebInventory.Shop_Data)) As List(Of ListInventory_Data)
            ' Maps the ProductLevel fields back to inventory fields, keeping their order.
            Return (From s In shops Select New ListInventory_Data With {.InventoryID = s.ProductLevelID, .InventoryName = s.ProductLevelName}).ToList()
        End Function

        '--เอกสาร
        ' Purpose  : เอกสารใหม่ สถานะ 0 วันที่วันนี้
        Public Function AddReduce_NewDocument(ByVal typeID As Integer, ByVal inventoryID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Document IDs are numbered per shop: the next ID is the shop's highest DocumentID
            ' plus 1. A shop with no documents starts at 1, and if its highest ID is 7 the new one
            ' is 8.
            Dim documentID As Integer = CInt(db.List("SELECT IFNULL(MAX(DocumentID),0)+1 AS id FROM document WHERE ShopID=@p0", cnn, inventoryID).Rows(0)("id"))
            ' @p1 is bound twice, so the new document's ShopID and InventoryID both take the
            ' inventoryID argument. The date is the database's current date and the status is 0.
            db.sqlExecute("INSERT INTO document(DocumentID,ShopID,DocumentTypeID,DocumentDate,DocumentStatus,InventoryID,InsertStaffID,InsertDate) VALUES(@p0,@p1,@p2,CURDATE(),0,@p1,@p3,NOW())", cnn, documentID, inventoryID, typeID, staffID)
            ' Reloading fills docData from the stored row, including the type name from
            ' documenttype.
            Return LoadDocumentDetail(documentID, inventoryID, False, 0, 0, docData, resultText)
        End Function

        ' Purpose  : อ่านหัวเอกสารและรายการตามลำดับ DocDetailID
        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal flag As Boolean, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' A document is keyed by DocumentID together with ShopID. Because of the inner join, a
            ' document whose type is missing from documenttype reads as not found.
            Dim dt As DataTable = db.List("SELECT d.*, t.DocumentTypeName FROM document d INNER JOIN documenttype t ON d.DocumentTypeID=t.DocumentTypeID WHERE d.DocumentID=@p0 AND d.ShopID=@p1", cnn, docID, shopID)
            If dt.Rows.Count = 0 Then
                resultText = "Document not found"
                Return False
            End If
            Dim r As DataRow = dt.Rows(0)
            ' docData is replaced by a new object, so the old DocDetailList is dropped rather than
            ' merged. A NULL DueDate becomes Nothing, which
            ' SaveTransferOrRequestDocumentDataIntoDB turns back into NULL.
            docData = New Document_Data With {
                .DocumentID = docID, .DocumentShopID = shopID, .DocumentTypeName = r("DocumentTypeName").ToString(),
                .DocumentNumber = r("DocumentNumber").ToString(), .DocumentDate = CDate(r("DocumentDate")),
                .DueDate = If(IsDBNull(r("DueDate")), Nothing, CDate(r("DueDate"))), .DocumentNote = r("DocumentNote").ToString(),
                .DocumentStatus = CInt(r("DocumentStatus")), .DocumentInventoryID = CInt(r("InventoryID")),
                .InsertStaffID = CInt(r("InsertStaffID")), .UpdateStaffID = CInt(r("UpdateStaffID")),
                .ApproveDocStaffID = CInt(r("ApproveStaffID")), .CancelStaffID = CInt(r("CancelStaffID"))}
            ' Ordering by DocDetailID fixes the list positions that UpdateDocDetailForRODocument
            ' uses as its index. The inner join leaves out lines whose ProductID has no materials
            ' row.
            For Each l As DataRow In db.List("SELECT dd.*, m.MaterialCode, m.MaterialName FROM docdetail dd INNER JOIN materials m ON dd.ProductID=m.MaterialID WHERE dd.DocumentID=@p0 AND dd.ShopID=@p1 ORDER BY dd.DocDetailID", cnn, docID, shopID).Rows
                docData.DocDetailList.Add(New DocDetail_Data With {
                    .DocDetailID = CInt(l("DocDetailID")), .AdjustLinkGroup = CInt(l("AdjustLinkGroup")),
                    .MaterialCode = l("MaterialCode").ToString(), .MaterialName = l("MaterialName").ToString(),
                    .Amount = CDec(l("ProductAmount")), .MaterialNetPrice = CDec(l("ProductNetPrice")), .UnitID = CInt(l("UnitID")),
                    .UnitName = l("UnitName").ToString(), .ExtraText1 = l("ExtraText1").ToString(), .ExtraText2 = l("ExtraText2").ToString()})
            Next
            Return True
        End Function

        ' Purpose  : บันทึกหัวเอกสาร ให้เลขที่เอกสาร และเปลี่ยนสถานะเป็น 1 (กำลังทำงาน)
        Public Function SaveTransferOrRequestDocumentDataIntoDB(ByRef docData As Document_Data, ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal documentDate As Date, ByVal note As String, ByVal dueDate As Date, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            Dim number As String = docData.DocumentNumber
            ' A number is assigned only the first time; later saves keep the existing one.
            If number = "" Then
                ' The next number is the highest DocumentNumber plus 1 among this shop's documents
                ' of the same type as this document, so if that type's highest is 41, this one
                ' gets 42.
                number = db.List("SELECT IFNULL(MAX(DocumentNumber),0)+1 AS n FROM document d WHERE ShopID=@p0 AND DocumentTypeID=(SELECT DocumentTypeID FROM document WHERE DocumentID=@p1 AND ShopID=@p0)", cnn, docData.DocumentShopID, docData.DocumentID).Rows(0)("n").ToString()
            End If
            ' The status condition lets only new (0) or working (1) documents change, and every
            ' successful save moves the document to 1. Zero affected rows is how a wrong status is
            ' detected.
            If db.sqlExecute("UPDATE document SET InventoryID=@p2, ToInventoryID=@p3, DocumentDate=@p4, DocumentNote=@p5, DueDate=@p6, InvoiceRef=@p7, DocumentNumber=@p8, " &
                             "DocumentStatus=1, UpdateStaffID=@p9, UpdateDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1 AND DocumentStatus IN (0,1)", cnn,
                             docData.DocumentID, docData.DocumentShopID, inventoryID, toInventoryID, documentDate.Date, note,
                             If(dueDate = Nothing, CObj(DBNull.Value), dueDate.Date), invoiceNo, number, staffID) = 0 Then
                resultText = "Only a new or working document can be saved"
                Return False
            End If
            ' Reloads so docData shows the assigned number and the new status.
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ' Purpose  : เอกสารล่าสุดของพนักงานที่ยังอยู่ในสถานะ 0 หรือ 1; ไม่พบ คือเอกสารว่าง (-1) ของคลังนี้
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal typeID As Integer, ByRef found As Boolean, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Picks the single newest open document of this type created by the given staff,
            ' ordered by InsertDate and then DocumentID. It may belong to any shop.
            Dim dt As DataTable = db.List("SELECT DocumentID, ShopID FROM document WHERE InsertStaffID=@p0 AND DocumentTypeID=@p1 AND DocumentStatus IN (0,1) ORDER BY InsertDate DESC, DocumentID DESC LIMIT 1", cnn, staffID, typeID)
            found = dt.Rows.Count > 0
            ' found carries the search result; the return value only reports whether loading the
            ' found document worked.
            If found Then Return LoadDocumentDetail(CInt(dt.Rows(0)("DocumentID")), CInt(dt.Rows(0)("ShopID")), False, 0, 0, docData, resultText)
            ' With no open document, docData becomes a blank Document_Data with status -1 and this
            ' module's inventory, and False is returned.
            docData = New Document_Data With {.DocumentInventoryID = inventoryID}
            Return False
        End Function

        Public Function CancelDocument(ByRef docData As Document_Data, ByVal staffID As Integer, ByRef resultText As String) As Boolean
            ' The update has no status condition, so a document at any status, approved ones
            ' included, is set to 99. The reload then reflects the change.
            db.sqlExecute("UPDATE document SET DocumentStatus=99, CancelStaffID=@p2, CancelDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1", cnn, docData.DocumentID, docData.DocumentShopID, staffID)
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Public Function CancelDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Cancels on behalf of the staff this module was created for.
            Return CancelDocument(docData, staffID, resultText)
        End Function

        ' Purpose  : วันที่เอกสารอยู่ในเดือนที่ปิดบัญชีแล้ว (property.CloseAccountDate) ให้อนุมัติด้วยวันที่วันนี้
        Public Function Document_CheckValidDateForApproveDocument(ByVal docData As Document_Data, ByRef newDate As Date, ByRef resultText As String) As Boolean
            ' Any property row whose CloseAccountDate is on or after the document date places the
            ' document in a closed period.
            Dim dt As DataTable = db.List("SELECT CloseAccountDate FROM property WHERE CloseAccountDate>=@p0", cnn, docData.DocumentDate.Date)
            ' In that case approval uses today's date; otherwise it uses the document's own date.
            ' A document dated on the closing date itself already counts as closed. The function
            ' always returns True.
            newDate = If(dt.Rows.Count > 0, Date.Today, docData.DocumentDate)
            Return True
        End Function

        Public Function ApproveDirectRODocumentData(ByRef docData As Document_Data, ByVal newDate As Date, ByRef resultText As String) As Boolean
            ' Direct approval takes the date produced by Document_CheckValidDateForApproveDocument
            ' and records this module's staff.
            Return Approve(docData, newDate, staffID, resultText)
        End Function

        Public Function ApprovePODocumentData(ByRef docData As Document_Data, ByVal staffID As Integer, ByRef resultText As String) As Boolean
            ' Keeps the document's own date without a closed-period check, and records the staff
            ' given.
            Return Approve(docData, docData.DocumentDate, staffID, resultText)
        End Function

        ' Purpose  : อนุมัติเอกสารที่กำลังทำงาน (สถานะ 1) เป็นสถานะ 2
        Private Function Approve(ByRef docData As Document_Data, ByVal documentDate As Date, ByVal staffID As Integer, ByRef resultText As String) As Boolean
            ' Only status 1 moves to 2, so a new document must first be saved through
            ' SaveTransferOrRequestDocumentDataIntoDB. Zero affected rows signals any other
            ' status.
            If db.sqlExecute("UPDATE document SET DocumentStatus=2, DocumentDate=@p2, ApproveStaffID=@p3, ApproveDate=NOW() WHERE DocumentID=@p0 AND ShopID=@p1 AND DocumentStatus=1", cnn,
                             docData.DocumentID, docData.DocumentShopID, documentDate.Date, staffID) = 0 Then
                resultText = "Only a working document can be approved"
                Return False
            End If
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        ' Purpose  : เอกสารใหม่ประเภท typeID คัดลอกรายการจากเอกสารอ้างอิง ซึ่งต้องอยู่ในสถานะ refStatus
        Public Function NewRODocumentFromPO(ByVal typeID As Integer, ByVal refDocID As Integer, ByVal refShopID As Integer, ByVal refStatus As Integer, ByVal shopID As Integer, ByRef newDocument As Document_Data, ByRef resultText As String) As Boolean
            Dim refDocument As New Document_Data
            ' The reference is checked before anything is written, so a missing or
            ' wrongly-statused reference creates no new document.
            If Not LoadDocumentDetail(refDocID, refShopID, False, 0, 0, refDocument, resultText) Then Return False
            If refDocument.DocumentStatus <> refStatus Then
                resultText = "The referenced document is not at the required status"
                Return False
            End If
            ' The new document is created in shopID, which also becomes its inventory.
            If Not AddReduce_NewDocument(typeID, shopID, newDocument, resultText) Then Return False
            ' Links back to the reference by both its DocumentID and its ShopID.
            db.sqlExecute("UPDATE document SET DocumentIDRef=@p2, DocIDRefShopID=@p3 WHERE DocumentID=@p0 AND ShopID=@p1", cnn, newDocument.DocumentID, shopID, refDocID, refShopID)
            ' Lines are copied with their DocDetailIDs, units, amounts and prices unchanged. Lines
            ' added later through AddDocDetailForRODocument therefore continue after the highest
            ' copied ID.
            db.sqlExecute("INSERT INTO docdetail(DocDetailID,DocumentID,ShopID,ProductID,ProductUnit,ProductAmount,ProductPricePerUnit,ProductTaxType,UnitName,UnitSmallAmount,UnitID,ProductNetPrice,AdjustLinkGroup,ExtraText1,ExtraText2) " &
                          "SELECT DocDetailID,@p0,@p1,ProductID,ProductUnit,ProductAmount,ProductPricePerUnit,ProductTaxType,UnitName,UnitSmallAmount,UnitID,ProductNetPrice,AdjustLinkGroup,ExtraText1,ExtraText2 " &
                          "FROM docdetail WHERE DocumentID=@p2 AND ShopID=@p3", cnn, newDocument.DocumentID, shopID, refDocID, refShopID)
            ' Reloads so newDocument holds the copied lines.
            Return LoadDocumentDetail(newDocument.DocumentID, shopID, False, 0, 0, newDocument, resultText)
        End Function

        '--รายการสินค้า
        Public Function Material_GetMaterialByCode(ByVal code As String, ByVal docData As Document_Data, ByVal list As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            ' Matches the code exactly, and duplicate codes add one entry each. Entries are
            ' appended to list, and the whole list's count decides success.
            For Each r As DataRow In db.List("SELECT MaterialID, MaterialName FROM materials WHERE MaterialCode=@p0", cnn, code).Rows
                list.Add(New ListMaterialDetail_Data With {.MaterialID = CInt(r("MaterialID")), .MaterialName = r("MaterialName").ToString()})
            Next
            If list.Count = 0 Then resultText = "Material not found"
            Return list.Count > 0
        End Function

        ' Purpose  : หน่วยของวัตถุดิบ พร้อมอัตราส่วนกับหน่วยเล็กสุด และหน่วยเริ่มต้น
        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal flag As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            ' Returns every unit defined for the material, ordered by UnitID. An empty list means
            ' the material has no units, which SaveDocDetail would reject.
            Return (From r As DataRow In db.List("SELECT * FROM materialunit WHERE MaterialID=@p0 ORDER BY UnitID", cnn, materialID).Rows
                    Select New MaterialUnitForDocDetail_Data With {
                        .UnitLargeID = CInt(r("UnitID")), .UnitLargeName = r("UnitName").ToString(), .UnitLargeRatio = CDec(r("UnitLargeRatio")),
                        .UnitSmallRatio = CDec(r("UnitSmallRatio")), .DefaultPrice = CDec(r("DefaultPrice")), .IsDefault = CBool(r("IsDefault"))}).ToList()
        End Function

        ' Purpose  : เพิ่มรายการด้วย DocDetailID ถัดไปของเอกสาร; จำนวนเก็บในหน่วยเล็กสุดด้วย
        Public Function AddDocDetailForRODocument(ByRef docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            ' Line IDs are numbered per document: the highest DocDetailID plus 1, starting at 1
            ' for an empty document.
            Dim docDetailID As Integer = CInt(db.List("SELECT IFNULL(MAX(DocDetailID),0)+1 AS id FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1", cnn, docData.DocumentID, docData.DocumentShopID).Rows(0)("id"))
            ' Both SQL texts given to SaveDocDetail bind the same positional order, with @p0 to
            ' @p2 being line, document and shop, so the UPDATE can use them as its key.
            Return SaveDocDetail("INSERT INTO docdetail(DocDetailID,DocumentID,ShopID,ProductID,ProductUnit,ProductAmount,ProductPricePerUnit,ProductTaxType,UnitName,UnitSmallAmount,UnitID,ProductNetPrice) " &
                                 "VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11)", docData, docDetailID, materialID, amount, unitID, pricePerUnit, discountAmount, vatType, resultText)
        End Function

        Public Function UpdateDocDetailForRODocument(ByRef docData As Document_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            ' index is a position in DocDetailList, so docData must reflect the latest load; any
            ' line added or removed since then would shift positions.
            If index < 0 OrElse index >= docData.DocDetailList.Count Then
                resultText = "Document line not found"
                Return False
            End If
            Return SaveDocDetail("UPDATE docdetail SET ProductID=@p3, ProductUnit=@p4, ProductAmount=@p5, ProductPricePerUnit=@p6, ProductTaxType=@p7, UnitName=@p8, UnitSmallAmount=@p9, UnitID=@p10, ProductNetPrice=@p11 " &
                                 "WHERE DocDetailID=@p0 AND DocumentID=@p1 AND ShopID=@p2", docData, docData.DocDetailList(index).DocDetailID, materialID, amount, unitID, pricePerUnit, discountAmount, vatType, resultText)
        End Function

        Private Function SaveDocDetail(ByVal sql As String, ByRef docData As Document_Data, ByVal docDetailID As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal vatType As Integer, ByRef resultText As String) As Boolean
            ' ratio converts the chosen unit to smallest units. A unit not defined for this
            ' material stops the save before anything is written.
            Dim unit As DataTable = db.List("SELECT UnitName, UnitSmallRatio/UnitLargeRatio AS ratio FROM materialunit WHERE MaterialID=@p0 AND UnitID=@p1", cnn, materialID, unitID)
            If unit.Rows.Count = 0 Then
                resultText = "Unit not found for this material"
                Return False
            End If
            Dim ratio As Decimal = CDec(unit.Rows(0)("ratio"))
            ' Example: a unit with UnitLargeRatio 1 and UnitSmallRatio 12, amount 3, price 50 and
            ' discount 10 stores ProductUnit 12, UnitSmallAmount 36 and a net price of 3 x 50 - 10
            ' = 140. Here the discount is always taken as money.
            db.sqlExecute(sql, cnn, docDetailID, docData.DocumentID, docData.DocumentShopID, materialID, ratio, amount, pricePerUnit, vatType,
                          unit.Rows(0)("UnitName").ToString(), amount * ratio, unitID, CalculateMaterialTotalPrice(amount, pricePerUnit, discountAmount, False, vatType))
            ' The affected-row count is not checked; the reload returns the document as stored.
            Return LoadDocumentDetail(docData.DocumentID, docData.DocumentShopID, False, 0, 0, docData, resultText)
        End Function

        Public Function AddDocDetailForTransferRequest(ByRef docData As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            ' Transfer and request lines carry no price, discount or tax type, so their net price
            ' is 0.
            Return AddDocDetailForRODocument(docData, materialID, amount, unitID, 0D, 0D, 0D, 0, resultText)
        End Function

        Public Function UpdateDocDetailForTransferRequest(ByRef docData As Document_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            Return UpdateDocDetailForRODocument(docData, index, materialID, amount, unitID, 0D, 0D, 0D, 0, resultText)
        End Function

        ' Purpose  : วัตถุดิบที่ยอดคงเหลือ ณ วันที่เอกสาร ไม่พอกับจำนวนในเอกสาร
        Public Function CheckMaterialInStockEnoughForTransferDocument(ByVal docData As Document_Data, ByRef list As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
            ' Stock is counted from the first day of the document's month, so for a document on
            ' the 20th the range is the 1st to the 20th; movement before that month does not enter
            ' the balance.
            Dim beginDate As New Date(docData.DocumentDate.Year, docData.DocumentDate.Month, 1)
            ' Quantities are summed per material in smallest units, so two lines of the same
            ' material are checked together.
            For Each line As DataRow In db.List("SELECT ProductID, SUM(UnitSmallAmount) AS qty FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1 GROUP BY ProductID", cnn, docData.DocumentID, docData.DocumentShopID).Rows
                ' Only approved documents of this document's shop count toward the balance.
                Dim stock As DataTable = ClsWebInventory.Documents.CreateDummyEndingStockByMaterial(db, cnn, beginDate, docData.DocumentDate, docData.DocumentShopID, CInt(line("ProductID")))
                ' No approved movement means a balance of 0.
                Dim current As Decimal = If(stock.Rows.Count > 0, CDec(stock.Rows(0)("qty")), 0D)
                ' Example: a balance of 30 against 36 needed adds the material with CurrentAmount
                ' 30, while a balance equal to the need passes.
                If current < CDec(line("qty")) Then list.Add(New MaterialTransferAndCurrentAmount_Data With {.MaterialID = CInt(line("ProductID")), .CurrentAmount = current})
            Next
            ' Returns True when nothing is short. list is appended to, so entries already in it
            ' also make the result False.
            Return list.Count = 0
        End Function

        ' Purpose  : ราคารวม = จำนวน x ราคาต่อหน่วย หักส่วนลด (เป็นจำนวนเงิน หรือเป็นร้อยละ)
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal price As Decimal, ByVal discount As Decimal, ByVal isPercent As Boolean, ByVal vatType As Integer) As Decimal
            Dim total As Decimal = amount * price
            ' Example: amount 4 at price 25 gives 100; a 10 percent discount gives 90, and a money
            ' discount of 10 also gives 90. The result is not floored, so a discount above the
            ' total gives a negative price.
            Return If(isPercent, total - total * discount / 100D, total - discount)
        End Function
    End Class

End Namespace
