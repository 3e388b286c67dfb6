' One test a job of the page "Adjust Ending Stock", through the running site, then the rules they rest on.
Public Class PageTests
    ''' <summary>
    ''' Carries the query values the login hands on but no DocumentID, so the page has to choose the
    ''' document itself.
    ''' </summary>
    Private Const Plain As String = Browser.PagePath & "?LangID=1&StaffID=1&StaffRoleID=1&InvenID=1"

    Private Shared Function Lines(ByVal b As Browser) As DataTable
        ' Keys on DocumentID and DocumentShopID in the current Url, so it reads the document the
        ' browser is on; Rows(0) is the lowest DocDetailID, in these tests the first pair's
        ' negation row.
        Return Browser.Rows("SELECT * FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1 ORDER BY DocDetailID", b.Query("DocumentID"), b.Query("DocumentShopID"))
    End Function

    Private Shared Function Header(ByVal b As Browser) As DataRow
        Return Browser.Rows("SELECT * FROM document WHERE DocumentID=@p0 AND ShopID=@p1", b.Query("DocumentID"), b.Query("DocumentShopID")).Rows(0)
    End Function

    Private Shared Function EditLink(ByVal b As Browser, ByVal docDetailID As Integer) As String
        ' The listing's href is relative to the Inventory folder and HTML-encoded, hence the
        ' decode and the callers' prefix; the & after the id keeps 2 from matching 20, and a
        ' missing link gives an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(b.Html, "href=""(AddReduceMonthlyStockAndCost_New\.aspx\?Action=3&ModeEdit=1&DocDetailID=" & docDetailID & "&[^""]*)""").Groups(1).Value)
    End Function

    <Fact>
    Public Sub OpensInThaiAndEnglishWithListsAndCreate()
        Dim th As Browser = Browser.SignIn(3, 2)
        Assert.Contains(Browser.PagePath & "?LangID=2&StaffID=3&StaffRoleID=2&InvenID=1", th.Url)
        Assert.Equal("สร้างเอกสาร", th.Text("btnCreateDocument"))
        Assert.Equal("ชื่อเอกสาร", th.Text("lb1"))
        Assert.Equal("รหัสสินค้า", th.Text("lh1"))
        Assert.Contains("ยืนยันการอนุมัติ", th.Tag("btnAppove"))
        Assert.Equal("-", th.Text("lbDocumentStatus"))
        Assert.DoesNotContain("disabled=""disabled""", th.Tag("btnCreateDocument"))
        Assert.Equal({"1", "2"}, th.Options("ddlInv"))
        Assert.Equal({"0", "2", "3"}, th.Options("ddlToInv"))
        Assert.Equal("-1", th.Value("RdoDues_DdlYear"))
        Assert.Equal(Date.Today.Year.ToString(), th.Value("RdoDocs_DdlYear"))
        Assert.Contains(">" & (Date.Today.Year + 543) & "<", th.Html)
        Assert.Equal(13, th.Options("RdoDues_DdlMonth").Length)

        Dim en As Browser = Browser.SignIn(3, 1)
        Assert.Equal("Create Document", en.Text("btnCreateDocument"))
        Assert.Equal("Document Name", en.Text("lb1"))
        Assert.Equal("Adjust Ending Stock", en.Text("lt"))
    End Sub

    <Fact>
    Public Sub SendsStrangersAndBadQueriesToLogout()
        Assert.EndsWith("/logout.aspx", New Browser().RedirectOf(Plain))
        Dim b As Browser = Browser.SignIn(1)
        Assert.Null(b.RedirectOf(Plain))
        For Each query As String In {"StaffID=1&StaffRoleID=1&InvenID=1", "LangID=x&StaffID=1&StaffRoleID=1&InvenID=1",
                                     "LangID=1&StaffRoleID=1&InvenID=1", "LangID=1&StaffID=1&StaffRoleID=a&InvenID=1"}
            Assert.EndsWith("/logout.aspx", b.RedirectOf(Browser.PagePath & "?" & query))
        Next
        Assert.Contains("Unknown staff ID", Browser.SignIn(99).Text("lbMessage"))
    End Sub

    <Fact>
    Public Sub CreatesANewDocument()
        Dim b As Browser = Browser.SignIn(1).Post("btnCreateDocument")
        Assert.Contains("Action=1", b.Url)
        Assert.Equal("New", b.Text("lbDocumentStatus"))
        Dim doc As DataRow = Header(b)
        Assert.Equal({0, 54, 1}, {CInt(doc("DocumentStatus")), CInt(doc("DocumentTypeID")), CInt(doc("InsertStaffID"))})
        Assert.Equal(Date.Today, CDate(doc("DocumentDate")))
    End Sub

    <Fact>
    Public Sub SavesTheHeaderWithARunningNumber()
        Dim b As Browser = Browser.SignIn(1).Post("btnCreateDocument")
        b.Post("btnSave", "txtNote", "month end", "RdoDues_DdlDay", "20", "RdoDues_DdlMonth", "1", "RdoDues_DdlYear", (Date.Today.Year + 1).ToString())
        Assert.Contains("Action=2", b.Url)
        Assert.Equal("Working", b.Text("lbDocumentStatus"))
        Dim doc As DataRow = Header(b)
        Assert.Equal(1, CInt(doc("DocumentStatus")))
        Assert.Equal("month end", doc("DocumentNote").ToString())
        Assert.Equal(New Date(Date.Today.Year + 1, 1, 20), CDate(doc("DueDate")))
        Assert.Equal(doc("DocumentNumber").ToString(), b.Text("lbDocumentNumber"))

        ' Without a picked due year DueDate stays null, and the number is one above the first;
        ' this holds because the tests run one at a time on the shared database.
        b.Post("btnCreateDocument").Post("btnSave", "txtNote", "no due date")
        Dim second As DataRow = Header(b)
        Assert.True(IsDBNull(second("DueDate")))
        Assert.Equal(CInt(doc("DocumentNumber")) + 1, CInt(second("DocumentNumber")))
    End Sub

    <Fact>
    Public Sub LooksMaterialsUpWithLastMonthsEndingStock()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().Post("txtCode", "txtCode", "M001")
        Assert.Equal("Sugar", b.Text("lbMaterialName"))
        Assert.Equal("90.00 Kg", b.Text("lbMaterialStock"))      ' 100 carried forward, 10 wasted last month
        Assert.Equal("20.00", b.Text("lbMaterialCost"))
        Assert.Equal("1", b.Value("ddlUnit"))
        Assert.Equal("90.00", b.Value("txtAmount"))
        Assert.Contains("this.disabled=true;", b.Tag("btnSaveMaterial"))

        ' An unknown code shows No Data and renders the save button disabled, so no line can be
        ' saved for it.
        b.Post("txtCode", "txtCode", "NO-SUCH-CODE")
        Assert.Equal("No Data", b.Text("lbMaterialName"))
        Assert.Contains("disabled=""disabled""", b.Tag("btnSaveMaterial"))
    End Sub

    <Fact>
    Public Sub ChangingTheUnitConvertsStockAndCost()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().Post("txtCode", "txtCode", "M002")
        Assert.Equal("48.00 Bottle", b.Text("lbMaterialStock"))
        ' M002 stands at 48.00 bottles or 4.00 boxes, so 12 bottles make a box; at 300.00 a box
        ' the price field holds the line total 4 × 300.00 = 1200.00, not a unit price.
        b.Post("ddlUnit", "ddlUnit", "4")
        Assert.Equal("4.00 Box", b.Text("lbMaterialStock"))
        Assert.Equal("300.00", b.Text("lbMaterialCost"))
        Assert.Equal("4.00", b.Value("txtAmount"))
        Assert.Equal("1200.00", b.Value("txtPricePerUnit"))
    End Sub

    <Fact>
    Public Sub AddsALinkedPairAndListsTheNewLine()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M001", "95", "1900")
        Assert.Contains("Action=2", b.Url)
        Dim rows As DataTable = Lines(b)
        Assert.Equal(2, rows.Rows.Count)
        Dim negation As DataRow = rows.Rows(0), restated As DataRow = rows.Rows(1)
        Assert.Equal({-90D, -20D, -1800D}, {CDec(negation("ProductAmount")), CDec(negation("ProductPricePerUnit")), CDec(negation("ProductNetPrice"))})
        Assert.Equal(negation("DocDetailID"), negation("AdjustLinkGroup"))
        Assert.Equal({95D, 20D, 1900D, 95D}, {CDec(restated("ProductAmount")), CDec(restated("ProductPricePerUnit")), CDec(restated("ProductNetPrice")), CDec(restated("UnitSmallAmount"))})
        Assert.Equal(negation("DocDetailID"), restated("AdjustLinkGroup"))
        Assert.Contains("90.00 Kg", restated("ExtraText1").ToString())
        Assert.Single(Regex.Matches(b.Html, "name=""chk"""))
        Assert.Contains(">M001</a>", b.Html)
    End Sub

    <Fact>
    Public Sub TakesAMaterialFromTheSearchWindow()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument()
        Dim url As String = b.Url
        b.Open(url & "&selMaterial=1&MaterialCode=M002")
        Assert.Equal("M002", b.Value("txtCode"))
        Assert.Equal("Fresh milk", b.Text("lbMaterialName"))
        Assert.Equal("48.00", b.Value("txtAmount"))
        b.Open(url & "&selMaterial=1&MaterialCode=NO-SUCH-CODE")
        Assert.Equal("No Data", b.Text("lbMaterialName"))
        Assert.Contains("disabled=""disabled""", b.Tag("btnSaveMaterial"))
    End Sub

    <Fact>
    Public Sub EditsALine()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M001", "95", "1900")
        b.Open(Browser.Site & "Inventory/" & EditLink(b, 2))
        Assert.Equal("M001", b.Value("txtCode"))
        Assert.Equal("1900.00", b.Value("txtPricePerUnit"))
        b.Post("btnSaveMaterial", "txtAmount", "80", "txtPricePerUnit", "1600")
        Dim line As DataRow = Lines(b).Rows(1)
        Assert.Equal({80D, 20D, 1600D}, {CDec(line("ProductAmount")), CDec(line("ProductPricePerUnit")), CDec(line("ProductNetPrice"))})
    End Sub

    <Fact>
    Public Sub EditAfterAnEarlierPairIsDeletedWritesTheEditedLine()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M001", "95", "1900").AddLine("M002", "50", "1250")
        b.Post("btnDelete", "chk", "1")
        b.Open(Browser.Site & "Inventory/" & EditLink(b, 4))
        b.Post("btnSaveMaterial", "txtAmount", "0", "txtPricePerUnit", "300")
        Dim line As DataRow = Lines(b).Rows(1)
        Assert.Equal(4, CInt(line("DocDetailID")))
        Assert.Equal({0D, 300D}, {CDec(line("ProductAmount")), CDec(line("ProductNetPrice"))})
    End Sub

    <Fact>
    Public Sub CancelsAnEdit()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M001", "95", "1900")
        b.Open(Browser.Site & "Inventory/" & EditLink(b, 2))
        b.Post("btnCancelMaterial", "txtAmount", "1")
        Assert.Contains("Action=2", b.Url)
        Assert.Equal("", b.Value("txtCode"))
        Assert.Equal(95D, CDec(Lines(b).Rows(1)("ProductAmount")))
    End Sub

    <Fact>
    Public Sub DeletesTheCheckedPairsOnly()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M001", "95", "1900").AddLine("M002", "50", "1250")
        b.Post("btnDelete")
        Assert.Equal(4, Lines(b).Rows.Count)
        b.Post("btnDelete", "chk", "1")
        Assert.Equal({3, 4}, (From r As DataRow In Lines(b).Rows Select CInt(r("DocDetailID"))).ToArray())
        Assert.Single(Regex.Matches(b.Html, "name=""chk"""))
    End Sub

    <Fact>
    Public Sub ApprovesWithAnApprovedAdjustmentAtTheEndOfLastMonth()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().Post("btnAppove")
        Assert.Contains("alert('Please specify products')", b.Html)
        Assert.Equal(1, CInt(Header(b)("DocumentStatus")))

        ' With a line, approval sets status 2 and creates exactly one type 53 document pointing
        ' back through DocumentIDRef and DocIDRefShopID, status 2, dated the day before the first
        ' of this month, e.g. 31 March for any day in April, copying each detail row's id,
        ' product, amount, net price and link group in order.
        b.AddLine("M003", "4", "2000").Post("btnAppove")
        Assert.Equal("Approved", b.Text("lbDocumentStatus"))
        Assert.Equal(2, CInt(Header(b)("DocumentStatus")))
        Dim adjustment As DataTable = Browser.Rows("SELECT * FROM document WHERE DocumentTypeID=53 AND DocumentIDRef=@p0 AND DocIDRefShopID=@p1", b.Query("DocumentID"), b.Query("DocumentShopID"))
        Assert.Equal(1, adjustment.Rows.Count)
        Assert.Equal(2, CInt(adjustment.Rows(0)("DocumentStatus")))
        Assert.Equal(New Date(Date.Today.Year, Date.Today.Month, 1).AddDays(-1), CDate(adjustment.Rows(0)("DocumentDate")))
        Dim copied As DataTable = Browser.Rows("SELECT DocDetailID, ProductID, ProductAmount, ProductNetPrice, AdjustLinkGroup FROM docdetail WHERE DocumentID=@p0 AND ShopID=@p1 ORDER BY DocDetailID", adjustment.Rows(0)("DocumentID"), adjustment.Rows(0)("ShopID"))
        Dim own As DataTable = Lines(b)
        Assert.Equal(own.Rows.Count, copied.Rows.Count)
        For i As Integer = 0 To own.Rows.Count - 1
            For Each column As String In {"DocDetailID", "ProductID", "ProductAmount", "ProductNetPrice", "AdjustLinkGroup"}
                Assert.Equal(own.Rows(i)(column), copied.Rows(i)(column))
            Next
        Next
    End Sub

    <Fact>
    Public Sub CancelsADocumentAndItsAdjustment()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M003", "4", "2000").Post("btnAppove").Post("btnCancelDocment")
        Assert.Equal("Cancelled", b.Text("lbDocumentStatus"))
        Assert.Contains("Created by: </span><span>Somchai  Jaidee", b.Html)
        Assert.Contains("Approve by: </span><span>Somchai  Jaidee", b.Html)
        Assert.Contains("Cancel by: </span><span>Somchai  Jaidee", b.Html)
        Assert.Equal(99, CInt(Header(b)("DocumentStatus")))
        Assert.Equal(99, CInt(Browser.Rows("SELECT DocumentStatus FROM document WHERE DocumentTypeID=53 AND DocumentIDRef=@p0", b.Query("DocumentID")).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ResetsTheCarriedForwardLines()
        Assert.Contains("display:none", Browser.SignIn(2).NewWorkingDocument().Tag("btnResetStockInDocument"))
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument().AddLine("M003", "4000", "2000", "5")
        Assert.DoesNotContain("display:none", b.Tag("btnResetStockInDocument"))
        Assert.Equal(-5D, CDec(Lines(b).Rows(0)("UnitSmallAmount")))
        b.Post("btnResetStockInDocument")
        Dim negation As DataRow = Lines(b).Rows(0)
        Assert.Equal({-5D, -5000D, -2500D}, {CDec(negation("ProductAmount")), CDec(negation("UnitSmallAmount")), CDec(negation("ProductNetPrice"))})
        Assert.Equal(negation("DocDetailID"), negation("AdjustLinkGroup"))
        Assert.Equal(2, Lines(b).Rows.Count)
    End Sub

    <Fact>
    Public Sub FindsLoadsAndCreatesDocumentsFromTheAddress()
        Dim b As Browser = Browser.SignIn(1).Post("btnCreateDocument")
        Dim unsaved As Integer = b.Query("DocumentID")
        b.Open(Plain)
        Assert.Equal("Cancelled", b.Text("lbDocumentStatus"))
        Assert.Equal(99, CInt(Browser.Rows("SELECT DocumentStatus FROM document WHERE DocumentID=@p0 AND ShopID=1", unsaved).Rows(0)(0)))

        b.NewWorkingDocument()
        Dim number As String = b.Text("lbDocumentNumber")
        b.Open(Plain)
        Assert.Equal("Working", b.Text("lbDocumentStatus"))
        Assert.Equal(number, b.Text("lbDocumentNumber"))

        b.Open(Browser.PagePath & "?Action=1&DocumentID=3&DocumentShopID=1&LangID=1&StaffID=1&StaffRoleID=1&InvenID=1")
        Assert.Equal("Carried-forward Stock", b.Text("lbDocumentName"))
        Assert.Equal("Approved", b.Text("lbDocumentStatus"))

        b.Open(Browser.PagePath & "?Action=4&DocumentID=3&DocumentShopID=1&DocumentStatus=2&RefDocumentShopID=1&LangID=1&StaffID=1&StaffRoleID=1&InvenID=1")
        Assert.Contains("Action=2", b.Url)
        Assert.Equal("New", b.Text("lbDocumentStatus"))
        Assert.Equal(54, CInt(Header(b)("DocumentTypeID")))
    End Sub

    <Fact>
    Public Sub ChangingTheInventoryRefreshesTheDestinations()
        Dim b As Browser = Browser.SignIn(1).Post("btnCreateDocument")
        Assert.Equal({"0", "2", "3"}, b.Options("ddlToInv"))
        b.Post("ddlInv", "ddlInv", "2")
        Assert.Equal({"0", "1", "3"}, b.Options("ddlToInv"))
    End Sub

    <Fact>
    Public Sub WindowButtonsOpenTheirWindowWithTheDocument()
        Dim b As Browser = Browser.SignIn(1).NewWorkingDocument()
        Dim ids As String = "DocumentID=" & b.Query("DocumentID") & "&DocumentShopID=" & b.Query("DocumentShopID")
        Assert.DoesNotContain("display:none", b.Tag("btnSearchRequestDocument"))
        For Each window As String() In {({"btnSeachDocument", "SearchDocument.aspx?RequestFormID="}), ({"btnSearchRequestDocument", "SearchDocumentPrefinish.aspx?Action=4&"}),
                                         ({"btnSearchMaterial", "SearchMaterials.aspx?Action=2&"}), ({"btnCreateDocumentfromTemplate", "SummaryAddReduceMonthlyStockAndCost_New.aspx?Load=4&"}),
                                         ({"btnPrint", "Report/CRReportTransferWithCostDocument.aspx?ViewRPT=1&"})}
            Assert.Matches("window\.open\('" & Regex.Escape(window(1)) & "[^']*" & ids & "&", b.Post(window(0)).Html)
        Next
    End Sub

    <Fact>
    Public Sub AnApprovedStockCountThisMonthLocksTheAmount()
        Dim page As String = Browser.PagePath & "?LangID=1&StaffID=3&StaffRoleID=2&InvenID=2"
        Dim b As Browser = Browser.SignIn(3).Open(page)
        Assert.DoesNotContain("disabled=""disabled""", b.Tag("txtAmount"))
        Browser.Rows("INSERT INTO document(DocumentID,ShopID,DocumentTypeID,DocumentDate,DocumentStatus,InventoryID) VALUES(90,2,7,CURDATE(),2,2)")
        Try
            b.Open(page)
            Assert.Contains("disabled=""disabled""", b.Tag("txtAmount"))
            Assert.StartsWith("หมายเหตุ", b.Text("lbCheckCountingStock"))
        Finally
            Browser.Rows("DELETE FROM document WHERE DocumentID=90 AND ShopID=2")
        End Try
    End Sub

    <Fact>
    Public Sub OnlyARoleWithTheRightsApprovesAndCancels()
        Dim clerk As Browser = Browser.SignIn(2).NewWorkingDocument()
        Assert.Contains("disabled=""disabled""", clerk.Tag("btnAppove"))
        Assert.Contains("disabled=""disabled""", clerk.Tag("btnCancelDocment"))
        Dim manager As Browser = Browser.SignIn(1).NewWorkingDocument()
        Assert.DoesNotContain("disabled=""disabled""", manager.Tag("btnAppove"))
        Assert.DoesNotContain("disabled=""disabled""", manager.Tag("btnCancelDocment"))
    End Sub
End Class
