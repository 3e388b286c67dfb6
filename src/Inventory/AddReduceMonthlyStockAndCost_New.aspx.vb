Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Text
Imports MySql.Data.MySqlClient

Imports POSInventoryPOROModule
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage
Imports CLRUtility


''' <summary>
''' Runs the page that adjusts month-end stock and cost on documents of type DocumentTypeID: it
''' creates, saves, approves, cancels and prints them and edits their material lines. Each request
''' refills the shared docData field through LoadNewDocument or CheckDocument, and then
''' DisableButton and ShowReport build the buttons, header and line grid from it. The query-string
''' Action value chooses the path: 1 loads, 2 lists and adds, 3 edits a line, 4 creates a document.
''' pms_url carries the language, staff and inventory context through every redirect and popup. Each
''' material entry is stored as two docdetail rows that share one AdjustLinkGroup.
''' </summary>
Public Class Inventory_AddReduceMonthlyStockAndCost_New
    Inherits System.Web.UI.Page
    Dim objDB As New CDBUtil
    ''' <summary>
    ''' Opened in Page_Load and closed in Page_Unload, so each request has its own connection; every
    ''' query and ExecuteWithParameters call uses it.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' The document being worked on. A page instance lives for one request, so each handler refills
    ''' this field through LoadNewDocument or CheckDocument before DisableButton or ShowReport reads
    ''' it.
    ''' </summary>
    Dim docData As Document_Data
    Dim xUtilsFunc As New POSMySQL.POSControl.UtilityFunction
    Dim formatObject As New FormatClass  '//class สำหรับ format รูปแบบ

    Dim Zero As Decimal = 0D

    ''' <summary>
    ''' Created in Page_Load from staffID, InvId and langID. Besides document work, it answers the
    ''' StaffCan... permission checks in DisableButton.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Page_Load replaces this with en-US, so every ToString("###0.00", InvC) prints amounts with a
    ''' dot as the decimal separator whatever the server culture is.
    ''' </summary>
    Dim InvC As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    ''' <summary>
    ''' Taken from the InvenID query value. It sets headHQOrBranch (1 gives 0, anything else gives
    ''' 1), is the selection ShopInfo applies, and is the fallback inventory when ddlInv has -1
    ''' selected.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0    ' toInventoryID

    Dim langID As Integer = 2                           '--ภาษา 1:eng 2:thai
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim ListLangData As New List(Of Language_Data)      '--คำแปลภาษา
    Dim pms_url As String = ""
    ''' <summary>
    ''' The confirmation texts are filled by SetLanguage and embedded in the onclick confirm scripts
    ''' in DisableButton, so SetLanguage has to run before DisableButton in every request.
    ''' </summary>
    Dim msgSave As String = ""                          '--Message Business
    Dim msgApprove As String = ""                       '--Message Business
    Dim msgCancel As String = ""                        '--Message Business
    Dim msgDelete As String = ""                        '--Message Business
    ''' <summary>
    ''' Shown in an alert by btnAppove_ServerClick when the document has no lines to approve.
    ''' </summary>
    Dim msgCheckMaterial As String = ""
    ''' <summary>
    ''' Type number of the documents this page handles. It scopes the inventory lists in ShopInfo
    ''' and ToShopInfo, the working-document search in CheckDocument and the creation in
    ''' CreateNewDocument.
    ''' </summary>
    Dim DocumentTypeID As Integer = 54
    ''' <summary>
    ''' Only forwarded inside pms_url.
    ''' </summary>
    Dim RequestDocumentTypeID As Integer = 17
    ''' <summary>
    ''' 0 when InvenID is 1 and 1 otherwise; it only travels in pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Gates btnSearchMaterial_ServerClick. Nothing in this class changes it from True.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    Dim IPServer As String = ""
    Dim DBName As String = ""
    Dim ReceiveSetting As New ClsWebInventory.PropertyValue_Data
    ''' <summary>
    ''' Tells ShowReport, UnitName and SetMaterialInControl which input caused the refresh. They use
    ''' it to choose the next focused control, and ShowReport also uses it to decide whether the
    ''' price typed in txtPricePerUnit is kept. Initail means a plain render with no input involved.
    ''' </summary>
    Public Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

    ''' <summary>
    ''' Requires a logged-in user and numeric LangID, StaffID and StaffRoleID query values. A
    ''' missing or non-numeric value redirects to logout, and Response.Redirect ends the response
    ''' there. It then builds objInv and pms_url. On the first GET it fills the dropdowns and routes
    ''' on Action; postbacks leave rendering to the event handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated Then
            ClsWebInventory.Documents.ClickOnceButton(Me.Page, btnSaveMaterial)

            ' The connection is opened before anything below queries the database, including the
            ' inventory defaults, property values and objInv.
            objCnn = objDB.EstablishConnection

            '--ภาษา
            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If
            Dim invenMessage As String = ""
            Dim dataInvens As New List(Of ClsWebInventory.Shop_Data)
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, dataInvens, invenMessage)
            ' InvId is read straight from InvenID. The branch below compares the raw query value
            ' with 1, so only inventory 1 produces headHQOrBranch 0.
            InvId = Request.QueryString("InvenID")
            If Request.QueryString("InvenID") = 1 Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If
            ReceiveSetting = ClsWebInventory.Shops.GetPropertyValue(objDB, objCnn)
            Me.docData = New Document_Data()
            ' objInv needs staffID, InvId and langID, so it can only be created after all three
            ' query values have been read.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            xHeader.Style.Add("display", "none")
            ' pms_url starts with & and is appended after each target page's own parameters, so
            ' every redirect and popup repeats the same language, staff, role, type and inventory
            ' context.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")
            pms_url = pms_url & "&headHQOrBranch=" & headHQOrBranch
            Call SetLanguage()
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)

            InvC = New System.Globalization.CultureInfo("en-US")

            If Not IsPostBack Then              '--ทำการตรวจสอบการเปลี่ยน STATE ของ PAGE
                ' The document-date lists get only today's year, month and day, because a non-zero
                ' argument keeps one entry. The due-date lists get every entry with -1 selected;
                ' -1 means no due date, as tested in btnSave_ServerClick.
                ShowYear(Now.Year)
                RdoDocs_DdlYear.SelectedValue = Now.Year
                ShowDueYear()
                RdoDues_DdlYear.SelectedValue = -1

                ShowMonth(Now.Month)
                RdoDocs_DdlMonth.SelectedValue = Now.Month
                ShowDueMonth()
                RdoDues_DdlMonth.SelectedValue = -1

                ShowDay(Now.Day)
                RdoDocs_DdlDay.SelectedValue = Now.Day
                ShowDueDay()
                RdoDues_DdlDay.SelectedValue = -1

                ' Both branches end with InvId selected, because ShopInfo selects InvId whatever
                ' argument it gets.
                If InvId = 1 Then
                    ShopInfo(0)
                Else
                    ShopInfo(InvId)
                End If
                ddlInv.SelectedValue = InvId
                ' Only Action=2 takes the target-inventory list from DocumentShopID; every other
                ' case, including no Action, builds it from InvId.
                If Not Request.QueryString("Action") Is Nothing Then
                    If Request.QueryString("Action") = 2 Then
                        ToShopInfo(0, Request.QueryString("DocumentShopID"))
                    Else
                        ToShopInfo(0, InvId)
                    End If
                Else
                    ToShopInfo(0, InvId)
                End If

                Dim resultText As String = ""
                If Not Request.QueryString("Action") Is Nothing Then
                    If IsNumeric(Request.QueryString("Action")) Then
                        If Request.QueryString("Action") = 1 Then           '--load document detail
                            ' A DocumentID of 0 or less skips loading and shows this staff's
                            ' working document instead. An absent DocumentID reaches here as CInt
                            ' of Nothing, which is 0.
                            If CInt(Request.QueryString("DocumentID")) > 0 Then      '--load
                                ' Old-document ids absent from the query become 0 through CInt and
                                ' are passed on to LoadDocumentDetail unchanged.
                                If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                Else
                                    Dim newFindDocument As Boolean = False
                                    ' This fallback runs after every failed load. CheckDocument
                                    ' finds this staff's in-progress document of DocumentTypeID,
                                    ' cancelling it when its status is 0, and the page renders
                                    ' that document instead.
                                    Call CheckDocument(staffID, resultText, newFindDocument, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If
                            Else
                                Dim newFindDocument As Boolean = False
                                Call CheckDocument(staffID, resultText, newFindDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        ElseIf Request.QueryString("Action") = 2 Then          '--load document detail and search material
                            If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)

                                ' With ModeEdit the edit row takes the input; without it, focus
                                ' goes to the code box so the next material can be typed at once.
                                If Not Request.QueryString("ModeEdit") Is Nothing Then                            '//edit material

                                Else
                                    Me.txtCode.Focus()

                                End If
                            Else
                                ' The load error stays visible above whatever working document the
                                ' fallback renders.
                                Me.msgResponse.Text = resultText


                                Dim newFindDocument As Boolean = False
                                Call CheckDocument(staffID, resultText, newFindDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If

                        ElseIf Request.QueryString("Action") = 3 Then          '-- edit material in document detial 
                            ' Action=3 does anything only when ModeEdit is present, and it loads
                            ' without old-document ids.
                            If Not Request.QueryString("ModeEdit") Is Nothing Then          '-- edit material from document 
                                If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), 0, 0, resultText) Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                Else
                                    Me.msgResponse.Text = resultText


                                    Dim newFindDocument As Boolean = False
                                    Call CheckDocument(staffID, resultText, newFindDocument, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)

                                End If
                            End If

                        ElseIf Request.QueryString("Action") = 4 Then          '--load document detail and search material from perfinish documnent
                            ' Success redirects to Action=2 with the ids that CreateNewDocument
                            ' stored in the hidden fields, so the new document opens ready for
                            ' adding lines.
                            If CreateNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentStatus")), CInt(Request.QueryString("RefDocumentShopID")), resultText) Then
                                Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                            Else
                                Me.msgResponse.Text = resultText
                                Dim newFindDocument As Boolean = False
                                Call CheckDocument(staffID, resultText, newFindDocument, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        End If
                    End If
                Else
                    Dim newFindDocument As Boolean = False
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            End If

            If RequestDocumentTypeID = 1002 Then
                lt.Text = "เอกสารโอนเบเกอรี"
            End If

        Else
            ' An unauthenticated request never reaches the database code above.
            Response.Redirect("../logout.aspx")
        End If
    End Sub

    ' Purpose  : Set Language
    Sub SetLanguage()
        ' Reads four sections of group 10004 from Resources\Language02.xml for langID and assigns
        ' the entries by position. The label mapping therefore depends on the order of entries in
        ' that file, and some positions are skipped, such as 3 and 5 of the header section. Any
        ' failure, such as a missing file or a list too short for an index, is swallowed, and the
        ' remaining labels keep their markup text.
        Try
            Dim k As Integer = 0
            Dim LangFile As String = "Language02.xml"                                           '--ภาษา
            Dim ResourcesFolder As String = Request.PhysicalApplicationPath                     '--ที่อยู่ของ folder resources
            ResourcesFolder = ResourcesFolder & "\Resources\"                                   '--ที่อยู่ของ sub folder
            ResourcesFolder = ResourcesFolder & LangFile                                        '--ที่อยู่ของ path ภาษา
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, langID, ResourcesFolder)

            btnCreateDocument.InnerText = ListLangData(0).Lang  '--สร้างเอกสาร
            btnSeachDocument.InnerText = ListLangData(1).Lang   '--ค้นหาเอกสาร 
            btnSave.InnerText = ListLangData(2).Lang            '--บันทึก
            btnAppove.InnerText = ListLangData(3).Lang          '--อนุมัติ 
            btnCancelDocment.InnerText = ListLangData(4).Lang   '--ยกเลิก
            btnPrint.InnerText = ListLangData(5).Lang           '--พิมพ์รายงาน
            btnSaveMaterial.InnerText = ListLangData(6).Lang    '--บันทึก
            btnCancelMaterial.InnerText = ListLangData(7).Lang  '--ยกเลิก
            btnDelete.InnerText = ListLangData(8).Lang          '--ลบ
            btnCreateDocumentfromTemplate.InnerText = "แสดงวัตถุดิบที่ใช้ไป"

            '--HeaderForm
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, langID, ResourcesFolder)
            lb1.Text = ListLangData(0).Lang     '--ชื่อเอกสาร
            lb2.Text = ListLangData(1).Lang     '--เลขที่เอกสาร
            lb3.Text = ListLangData(2).Lang     '--สถานะ
            lb5.Text = ListLangData(4).Lang     '--สาขา
            lb7.Text = ListLangData(6).Lang     '--หมายเหตุ
            lb8.Text = ListLangData(7).Lang     '--วันที่เอกสาร

            ' Column headings and the page title are hard-coded per language instead of read from
            ' the file. langID 2 gets Thai text and any other value gets English.
            If langID = 2 Then
                lh99.Text = "ยกยอดสต๊อก"
                lh100.Text = "ยกยอดต้นทุน"
                lh101.Text = "ราคาสุทธิ"
                lt.Text = "เอกสารปรับเพิ่ม-ลดใบยกยอดสินค้ารายเดือน"
                lh3.Text = "จำนวน"
            Else
                lh99.Text = "Ending Stock"
                lh100.Text = "Cost"
                lh101.Text = "Net Pricet"
                lt.Text = "Adjust Ending Stock"
                lh3.Text = "Qty."
            End If
            '--Detail
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 3, -1, langID, ResourcesFolder)
            lh1.Text = ListLangData(0).Lang     '--รหัสสินค้า
            lh2.Text = ListLangData(1).Lang     '--ชื่อสินค้า
            lh4.Text = ListLangData(3).Lang     '--จำนวน

            '--Business
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 5, -1, langID, ResourcesFolder)
            ' The business section supplies the confirm texts and the no-lines alert. Position 4
            ' is skipped and msgCheckMaterial comes from position 5.
            msgSave = ListLangData(0).Lang            '--ยืนยันการบันทึก
            msgApprove = ListLangData(1).Lang            '--ยืนยันการอนุมัติ
            msgCancel = ListLangData(2).Lang             '--ยืนยันการยกเลิก 
            msgDelete = ListLangData(3).Lang              '--ยืนยันการลบ 
            msgCheckMaterial = ListLangData(5).Lang             '--กรุณาระบุรายการสินค้า 

        Catch ex As Exception

        End Try
    End Sub

    ' Purpose  : Show Report on Document
    Sub ShowReport(ByVal objDocData As Document_Data, ByVal actionBy As FocusControl)
        ' Renders docData into the page: status text, header dropdowns, buttons by Action, the
        ' line grid split around the edited line and the staff footer. It then fills the edit
        ' inputs for the edited or newly picked material and locks the amount when this month
        ' already has a stock count. Every caller passes the docData field itself, so objDocData
        ' and docData refer to the same document.
        Dim listMaterial_Data As New List(Of ListMaterialDetail_Data)
        Dim CheckCancelDate As String = ""
        Dim sUserApprove As String = ""
        Dim sUserCancel As String = ""
        Dim errorMsg As String = ""
        Dim countRow As Integer = 0
        Dim editDocDetailID As Integer = 0
        Dim NowClass As Integer = 0
        Dim ColorStatus As Boolean = False
        Dim resultsMessage As String = ""
        Dim selMaterialCode As String = ""
        Dim selUnitID As Integer = 0
        Dim selPrice As Decimal = 0
        Dim selAmount As Decimal = 0

        ' -1 is the initial state with no document loaded. Any other status number is translated
        ' through the language-specific status list, and a number not found there leaves the label
        ' unchanged.
        If docData.DocumentStatus = -1 Then
            Me.lbDocumentStatus.Text = "-"
        Else
            Dim listStatus As List(Of ClsWebInventory.ListItem_Data) = ClsWebInventory.Documents.Status(langID)
            If listStatus.Count > 0 Then
                For i As Integer = 0 To listStatus.Count - 1
                    If listStatus(i).Value = docData.DocumentStatus Then
                        Me.lbDocumentStatus.Text = listStatus(i).Text
                        Exit For
                    End If
                Next
            End If
        End If
        ' A saved document (status above 0) reloads the inventory list and shrinks each date
        ' dropdown to the document's own day, month and year, so its date cannot be changed. Both
        ' inventory lists must be non-empty before SelectedValue is set; ToShopInfo ensures that
        ' for ddlToInv.
        If docData.DocumentStatus > 0 Then
            ShopInfo(docData.DocumentShopID)
            ShowYear(docData.DocumentDate.Year)
            ShowMonth(docData.DocumentDate.Month)
            ShowDay(docData.DocumentDate.Day)
            If Me.ddlInv.Items.Count > 0 And Me.ddlToInv.Items.Count > 0 Then
                Me.ddlInv.SelectedValue = docData.DocumentInventoryID
            End If
        Else
            If Me.ddlInv.Items.Count > 0 And Me.ddlToInv.Items.Count > 0 Then
                Me.ddlInv.SelectedValue = docData.DocumentInventoryID
            End If

        End If

        Me.lbDocumentName.Text = docData.DocumentTypeName
        Me.lbDocumentNumber.Text = docData.DocumentNumber
        ' An unset date equals Nothing, which is DateTime.MinValue, so today's date is selected
        ' instead. An unset due date selects -1 in all three lists.
        If docData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = docData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = docData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = docData.DocumentDate.Year
        End If
        txtNote.Text = docData.DocumentNote
        If docData.DueDate = Nothing Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = docData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = docData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = docData.DueDate.Year
        End If

        '//Button Save, Delete, Cancel
        If Not Request.QueryString("Action") Is Nothing Then
            If Request.QueryString("Action") = 2 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                btnSaveMaterial.Visible = True
                btnDelete.Visible = False
                btnCancelMaterial.Visible = True
            Else
                btnSaveMaterial.Visible = True
                btnDelete.Visible = True
                btnCancelMaterial.Visible = False
            End If
        End If
        '//end

        '--checkbox
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        '--Detial
        Dim docDetailList As New StringBuilder
        Dim docDetailList_Temp As New StringBuilder
        Dim conclusionIcome As New StringBuilder
        ' Delete stays disabled while the document has no lines.
        If docData.DocDetailList.Count() > 0 Then
            btnDelete.Disabled = False
        Else
            btnDelete.Disabled = True
        End If
        If docData.DocDetailList.Count > 0 Then
            ' editDocDetailID picks the row to edit. It is -1 (none) on an Initail render that
            ' came back from the search popup with selMaterial. It is the DocDetailID from the
            ' query when ModeEdit is present. Otherwise it stays 0.
            If Not Request.QueryString("selMaterial") Is Nothing Then
                Select Case actionBy
                    Case FocusControl.Initail
                        editDocDetailID = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then                            '//edit material
                            editDocDetailID = Request.QueryString("DocDetailID")
                        End If

                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then                            '//edit material
                    editDocDetailID = Request.QueryString("DocDetailID")
                End If
            End If

            ' n numbers only the rows that are displayed, so the skipped anchor rows leave no gaps
            ' in the numbering.
            Dim n As Integer = 1
            For i As Integer = 0 To docData.DocDetailList.Count - 1
                ' Rows whose DocDetailID equals their AdjustLinkGroup are the anchor rows that
                ' AddMaterialInDocDetial writes first. They are skipped, so each material entry
                ' appears once, as its user row.
                If docData.DocDetailList(i).DocDetailID <> docData.DocDetailList(i).AdjustLinkGroup Then
                    ' The row being edited is not rendered. Its code, unit, amount and net price
                    ' seed the edit inputs, hdfIndexList records its list index for
                    ' UpdateMaterialInDocDetial, and countRow -1 sends every later row to tr2.
                    If editDocDetailID = docData.DocDetailList(i).DocDetailID Then                           '//Edit Mode
                        ColorStatus = True
                        selMaterialCode = docData.DocDetailList(i).MaterialCode

                        selUnitID = docData.DocDetailList(i).UnitID
                        selAmount = CDec(docData.DocDetailList(i).Amount.ToString("###0.00", InvC))
                        selPrice = CDec(objDocData.DocDetailList(i).MaterialNetPrice.ToString("###0.00", InvC))
                        countRow = -1
                        Me.hdfIndexList.Value = i
                    Else
                        ' Rows before the edited one go to tr1 and rows after it to tr2, so the
                        ' edit form in trEdit takes the row's place. With no edited row, every row
                        ' lands in tr1. NowClass alternates row1 and row0 across both builders.
                        If countRow > -1 Then
                            If NowClass = 0 Then
                                docDetailList_Temp.Append("<tr class=""row1""" & CheckCancelDate & ">")
                                NowClass = 1
                            Else
                                docDetailList_Temp.Append("<tr class=""row0""" & CheckCancelDate & ">")
                                NowClass = 0
                            End If
                            docDetailList_Temp.Append("<td style=""text-align:center;"">" & n & "</td>")
                            ' The checkbox value is the link group. btnDelete_ServerClick passes
                            ' it to DeleteMaterialInDocDetail, which removes every row of that
                            ' group, anchor row included.
                            docDetailList_Temp.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docData.DocDetailList(i).AdjustLinkGroup & """></td>")
                            ' Only an open document (status 1) turns the code into a link back to
                            ' this page with Action=3 and ModeEdit for that line.
                            If docData.DocumentStatus = 1 Then
                                docDetailList_Temp.Append("<td style=""text-align:left;""><a href=""AddReduceMonthlyStockAndCost_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & docData.DocDetailList(i).DocDetailID & "&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & """>" & docData.DocDetailList(i).MaterialCode & "</a></td>")
                            Else
                                docDetailList_Temp.Append("<td style=""text-align:left;"">" & docData.DocDetailList(i).MaterialCode & "</td>")
                            End If
                            docDetailList_Temp.Append(" <td style=""text-align:left;"">" & docData.DocDetailList(i).MaterialName & "</td>")
                            ' ExtraText1 and ExtraText2 hold the stock and cost label markup
                            ' captured when the line was saved, and it is emitted here as is.
                            docDetailList_Temp.Append("<td>" & docData.DocDetailList(i).ExtraText1 & "</td>")                      '//in stock
                            docDetailList_Temp.Append("<td>" & docData.DocDetailList(i).ExtraText2 & "</td>")
                            docDetailList_Temp.Append("<td style=""text-align:center;"">" & docData.DocDetailList(i).Amount.ToString("###0.00", InvC) & "</td>")          '//qty
                            docDetailList_Temp.Append("<td style=""text-align:center;"">" & docData.DocDetailList(i).MaterialNetPrice.ToString("###0.00", InvC) & "</td>")
                            docDetailList_Temp.Append("<td style=""text-align:left;"">" & docData.DocDetailList(i).UnitName & "</td>")  '//unit name
                            docDetailList_Temp.Append("<td></td>")
                            docDetailList_Temp.Append("</tr>")

                        Else

                            If NowClass = 0 Then
                                docDetailList.Append("<tr class=""row1""" & CheckCancelDate & ">")
                                NowClass = 1
                            Else
                                docDetailList.Append("<tr class=""row0""" & CheckCancelDate & ">")
                                NowClass = 0
                            End If
                            docDetailList.Append("<td style=""text-align:center;"">" & n & "</td>")
                            ' Rows after the edited line carry their own DocDetailID as the
                            ' checkbox value.
                            docDetailList.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & docData.DocDetailList(i).DocDetailID & """></td>")
                            If docData.DocumentStatus = 1 Then
                                docDetailList.Append("<td style=""text-align:left;""><a href=""AddReduceMonthlyStockAndCost_New.aspx?Action=3&ModeEdit=1&DocDetailID=" & docData.DocDetailList(i).DocDetailID & "&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & """>" & docData.DocDetailList(i).MaterialCode & "</a></td>")
                            Else
                                docDetailList.Append("<td style=""text-align:left;"">" & docData.DocDetailList(i).MaterialCode & "</td>")
                            End If
                            docDetailList.Append(" <td style=""text-align:left;"">" & docData.DocDetailList(i).MaterialName & "</td>")
                            docDetailList.Append("<td>" & docData.DocDetailList(i).ExtraText1 & "</td>")                      '//in stock
                            docDetailList.Append("<td>" & docData.DocDetailList(i).ExtraText2 & "</td>")
                            docDetailList.Append("<td style=""text-align:center;"">" & docData.DocDetailList(i).Amount.ToString("###0.00", InvC) & "</td>")          '//qty
                            docDetailList.Append("<td style=""text-align:center;"">" & docData.DocDetailList(i).MaterialNetPrice.ToString("###0.00", InvC) & "</td>")
                            docDetailList.Append("<td style=""text-align:left;"">" & docData.DocDetailList(i).UnitName & "</td>")  '//unit name
                            docDetailList.Append("<td></td>")
                            docDetailList.Append("</tr>")

                        End If
                    End If
                    n = n + 1
                End If
            Next
        End If

        '//for Foot Detail
        conclusionIcome.Append("<tfoot>")

        conclusionIcome.Append("<tr style=""height:25px;"">")
        conclusionIcome.Append("<td colspan=""10"">")
        conclusionIcome.Append("<div class=""pagination"">")
        ' The footer names each staff member recorded on the document; an id of 0 or less is left
        ' out, and StaffInfo gives an empty name when its lookup fails.
        If docData.InsertStaffID > 0 Then
            conclusionIcome.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(docData.InsertStaffID) & "</span>" & " &nbsp;&nbsp;")
        End If
        If docData.UpdateStaffID > 0 Then
            conclusionIcome.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(docData.UpdateStaffID) & "</span>" & " &nbsp;&nbsp;")
        End If
        If docData.ApproveDocStaffID > 0 Then
            conclusionIcome.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(docData.ApproveDocStaffID) & "</span>" & " &nbsp;&nbsp;")
        End If
        If docData.CancelStaffID > 0 Then
            conclusionIcome.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(docData.CancelStaffID) & "</span>" & " &nbsp;&nbsp;")
        End If
        conclusionIcome.Append("</div>")
        conclusionIcome.Append("</td>")
        conclusionIcome.Append("</tr>")

        conclusionIcome.Append("</tfoot>")

        ' The edit row is shown only for an open document, which matches the edit links above.
        If docData.DocumentStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If
        tr1.Text = docDetailList_Temp.ToString()
        tr2.Text = docDetailList.ToString()
        ft.Text = conclusionIcome.ToString()


        ' Edit mode: the material is looked up again by its saved code to reload its name and
        ' units. UnitName is given the saved unit, and it rewrites txtAmount and txtPricePerUnit
        ' from the previous month's figures.
        If ColorStatus = True Then     '--editmode
            listMaterial_Data = SearchMaterialByCodeAndName(docData, selMaterialCode, resultsMessage)
            If listMaterial_Data.Count > 0 Then
                Me.btnSaveMaterial.Disabled = False
                Me.txtCode.Text = selMaterialCode
                Me.txtAmount.Text = selAmount.ToString("###0.00", InvC)
                Me.lbMaterialName.Text = listMaterial_Data(0).MaterialName
                Me.lbMaterialName.ForeColor = Drawing.Color.Black

                Call UnitName(docData, FocusControl.Price, editDocDetailID, listMaterial_Data(0).MaterialID, selUnitID, Request.QueryString("DocumentShopID"))

                ' If the refresh came from the amount, price, discount or VAT input, the price
                ' typed by the user is kept. Otherwise txtPricePerUnit is set back to the line's
                ' saved net price.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        selPrice = CDec(Me.txtPricePerUnit.Text)
                        Dim selTotalPrice As Decimal = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, 0, False, 0)

                    Case Else
                        Me.txtPricePerUnit.Text = selPrice
                        Dim selTotalPrice As Decimal = objInv.CalculateMaterialTotalPrice(selAmount, selPrice, 0, False, 0)
                End Select
            End If


            ' Focus moves forward: after the amount it goes to the unit list, and after the unit
            ' to the save button in both Action 2 and 3.
            Select Case actionBy
                Case FocusControl.Amount
                    ddlUnit.Focus()


                Case FocusControl.Unit
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If

            End Select



        ElseIf Not Request.QueryString("selMaterial") Is Nothing And actionBy = FocusControl.Initail Then
            listMaterial_Data = SearchMaterialByCodeAndName(docData, Request.QueryString("MaterialCode"), resultsMessage)
            If listMaterial_Data.Count > 0 Then

                Me.btnSaveMaterial.Disabled = False

                Me.txtCode.Text = Request.QueryString("MaterialCode")

                Me.lbMaterialName.Text = listMaterial_Data(0).MaterialName
                Me.lbMaterialName.ForeColor = Drawing.Color.Black
                Me.txtAmount.Text = listMaterial_Data(0).AddAmount.ToString("###0.00", InvC)

                Call UnitName(docData, FocusControl.Code, editDocDetailID, listMaterial_Data(0).MaterialID, -1, Request.QueryString("DocumentShopID"))
                If IsNumeric(txtAmount.Text) Then selAmount = CDec(Me.txtAmount.Text)
                If IsNumeric(Me.txtPricePerUnit.Text) Then selPrice = CDec(Me.txtPricePerUnit.Text)


            Else
                Me.btnSaveMaterial.Disabled = True

                Me.lbMaterialName.Text = "No Data"
                Me.lbMaterialName.ForeColor = Drawing.Color.Red
                Me.txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                Me.txtCode.Focus()

                Call UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))

            End If
        Else

            Select Case actionBy
                Case FocusControl.Amount
                    ddlUnit.Focus()


                Case FocusControl.Unit
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If

            End Select


        End If

        '---ตรวจสอบข้อมูลตรวจนับสต๊อก
        Try
            ' Counts status-2 documents of the stock-count types listed in
            ' stockcountmaterialsetting for the selected inventory, dated from the first of the
            ' current month to today. Any hit disables txtAmount and shows the note; an error
            ' leaves the field as it was. Example: on the 15th the window runs from the 1st to the
            ' 15th, whatever the document's own date is.
            Dim dt_stock As New DataTable
            Dim enddate As Date = New Date(Now.Year, Now.Month, 1)
            Dim sDate As New DateTime(Now.Year, Now.Month, Now.Day)
            Dim sql As String = "SELECT COUNT(*)AS nrows FROM document WHERE documenttypeid IN(SELECT stockcounttypeid FROM stockcountmaterialsetting WHERE langid=1) AND shopid=" & Me.ddlInv.SelectedValue & " AND documentdate>=" & Utilitys.FormatDate(enddate) & " AND documentdate<=" & Utilitys.FormatDate(sDate) & " AND documentstatus=2"
            dt_stock = objDB.List(sql, objCnn)
            If dt_stock.Rows.Count > 0 Then
                If dt_stock.Rows(0)("nrows") > 0 Then
                    Me.txtAmount.Enabled = False
                    Me.lbCheckCountingStock.Text = "หมายเหตุ : ระบบไม่อนุญาตให้ปรับจำนวนสต๊อกได้ กรณีที่มีเอกสารตรวจนับสต๊อกเรียบร้อยแล้ว"
                Else
                    Me.txtAmount.Enabled = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Purpose  : Show Year
    Sub ShowYear(ByVal selYear As Integer)
        ' A non-zero selYear keeps only the matching entry, which pins the document year; 0 lists
        ' every year. If selYear is not in the list, the dropdown stays empty.
        Me.RdoDocs_DdlYear.Items.Clear()
        Dim listYear_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, 3)
        If listYear_Data.Count > 0 Then
            If selYear = 0 Then                     '--clear year
                For i As Integer = 0 To listYear_Data.Count - 1
                    Dim listYear As New ListItem
                    listYear.Text = listYear_Data(i).Text
                    listYear.Value = listYear_Data(i).Value
                    Me.RdoDocs_DdlYear.Items.Add(listYear)
                Next
            Else
                For i As Integer = 0 To listYear_Data.Count - 1
                    If selYear = listYear_Data(i).Value Then
                        Dim listYear As New ListItem
                        listYear.Text = listYear_Data(i).Text
                        listYear.Value = listYear_Data(i).Value
                        Me.RdoDocs_DdlYear.Items.Add(listYear)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Due years always list every entry, so a due date stays selectable even when the document
    ''' date is pinned.
    ''' </summary>
    Sub ShowDueYear()
        Me.RdoDues_DdlYear.Items.Clear()
        Dim listYear_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, 3)
        If listYear_Data.Count > 0 Then
            For i As Integer = 0 To listYear_Data.Count - 1
                Dim listYear As New ListItem
                listYear.Text = listYear_Data(i).Text
                listYear.Value = listYear_Data(i).Value
                Me.RdoDues_DdlYear.Items.Add(listYear)
            Next
        End If
    End Sub

    ' Purpose  : Show Month
    Sub ShowMonth(ByVal selMonth As Integer)
        ' Follows the same single-entry or full-list rule as ShowYear, applied to months.
        Me.RdoDocs_DdlMonth.Items.Clear()
        Dim listMonth_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If listMonth_Data.Count > 0 Then
            If selMonth = 0 Then                    '--clear month
                For i As Integer = 0 To listMonth_Data.Count - 1
                    Dim listMonth As New ListItem
                    listMonth.Text = listMonth_Data(i).Text
                    listMonth.Value = listMonth_Data(i).Value
                    Me.RdoDocs_DdlMonth.Items.Add(listMonth)
                Next
            Else
                For i As Integer = 0 To listMonth_Data.Count - 1
                    If selMonth = listMonth_Data(i).Value Then
                        Dim listMonth As New ListItem
                        listMonth.Text = listMonth_Data(i).Text
                        listMonth.Value = listMonth_Data(i).Value
                        Me.RdoDocs_DdlMonth.Items.Add(listMonth)
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Due months always list every entry.
    ''' </summary>
    Sub ShowDueMonth()
        Me.RdoDues_DdlMonth.Items.Clear()
        Dim listMonth_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If listMonth_Data.Count > 0 Then
            For i As Integer = 0 To listMonth_Data.Count - 1
                Dim listMonth As New ListItem
                listMonth.Text = listMonth_Data(i).Text
                listMonth.Value = listMonth_Data(i).Value
                Me.RdoDues_DdlMonth.Items.Add(listMonth)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the same single-entry or full-list rule as ShowYear, applied to days.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        Me.RdoDocs_DdlDay.Items.Clear()

        Dim listDay_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If listDay_Data.Count > 0 Then
            If selDay = 0 Then                      '--clear day
                For i As Integer = 0 To listDay_Data.Count - 1
                    Dim listDay As New ListItem
                    listDay.Text = listDay_Data(i).Text
                    listDay.Value = listDay_Data(i).Value
                    Me.RdoDocs_DdlDay.Items.Add(listDay)
                Next
            Else
                For i As Integer = 0 To listDay_Data.Count - 1
                    If selDay = listDay_Data(i).Value Then
                        Dim listDay As New ListItem
                        listDay.Text = listDay_Data(i).Text
                        listDay.Value = listDay_Data(i).Value
                        Me.RdoDocs_DdlDay.Items.Add(listDay)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills every day into the due-day list and then also rebuilds ddlInv. The inventories come
    ''' from ListInventoryName, with 39 in the place where ShopInfo passes DocumentTypeID; when that
    ''' list is empty they come from GetInventoryView for InvId and the staff role. ShopInfo, which
    ''' runs later in Page_Load, replaces this list again.
    ''' </summary>
    Sub ShowDueDay()
        Me.RdoDues_DdlDay.Items.Clear()

        Dim listDay_Data As List(Of ClsWebInventory.DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If listDay_Data.Count > 0 Then
            For i As Integer = 0 To listDay_Data.Count - 1
                Dim listDay As New ListItem
                listDay.Text = listDay_Data(i).Text
                listDay.Value = listDay_Data(i).Value
                Me.RdoDues_DdlDay.Items.Add(listDay)
            Next
        End If

        Dim listInventoryInTask As New List(Of ListInventory_Data)
        Dim listShop_Data As New List(Of ClsWebInventory.Shop_Data)
        Dim errorMessage As String = ""
        objInv.ListInventoryName(staffRoleID, 39, listInventoryInTask, errorMessage)
        If listInventoryInTask.Count > 0 Then
            Me.ddlInv.Items.Clear()
            If Me.ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To listInventoryInTask.Count - 1
                    Me.ddlInv.Items.Insert(i, listInventoryInTask(i).InventoryName)
                    Me.ddlInv.Items.Item(i).Value = listInventoryInTask(i).InventoryID
                Next
            End If
        Else
            listShop_Data = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            Me.ddlInv.Items.Clear()
            If Me.ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To listShop_Data.Count - 1
                    Me.ddlInv.Items.Insert(i, listShop_Data(i).ProductLevelName)
                    Me.ddlInv.Items.Item(i).Value = listShop_Data(i).ProductLevelID
                Next
            End If
        End If

    End Sub

    ' Purpose  : Shop Information
    Sub ShopInfo(ByVal selShop As Integer)
        ' Rebuilds ddlInv from the inventories this staff role may use for DocumentTypeID. When
        ' that list is empty it falls back to GetInventoryView for InvId. It then selects InvId
        ' whatever selShop is; ShowReport overrides the selection afterwards with the document's
        ' inventory.
        Dim listShop_Data As New List(Of ClsWebInventory.Shop_Data)
        Dim listInventoryInTask As New List(Of ListInventory_Data)


        Dim errorMessage As String = ""

        objInv.ListInventoryName(staffRoleID, DocumentTypeID, listInventoryInTask, errorMessage)



        If listInventoryInTask.Count > 0 Then
            Me.ddlInv.Items.Clear()
            If Me.ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To listInventoryInTask.Count - 1
                    Me.ddlInv.Items.Insert(i, listInventoryInTask(i).InventoryName)
                    Me.ddlInv.Items.Item(i).Value = listInventoryInTask(i).InventoryID
                Next
            End If
        Else
            listShop_Data = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
            Me.ddlInv.Items.Clear()
            If Me.ddlInv.Items.Count = 0 Then
                For i As Integer = 0 To listShop_Data.Count - 1
                    Me.ddlInv.Items.Insert(i, listShop_Data(i).ProductLevelName)
                    Me.ddlInv.Items.Item(i).Value = listShop_Data(i).ProductLevelID
                Next
            End If
        End If
        If ddlInv.Items.Count > 0 Then
            Me.ddlInv.SelectedValue = InvId
        End If
    End Sub

    ' Purpose  : Shop Information
    Sub ToShopInfo(ByVal selShop As Integer, fromInvID As Integer)
        ' Fills ddlToInv with the targets reachable from fromInvID, falling back to
        ' GetToInventoryView when the module list is empty. It always prepends --Select-- with
        ' value 0, so the list is never empty afterwards, which ShowReport checks before it
        ' selects the source inventory.
        Dim listShop_Data As New List(Of ClsWebInventory.Shop_Data)
        Dim listInventoryInTask As New List(Of ListInventory_Data)


        Dim errorMessage As String = ""

        objInv.ListInventoryViewForSelectInventory(fromInvID, DocumentTypeID, listInventoryInTask, errorMessage)
        If listInventoryInTask.Count > 0 Then
            Me.ddlToInv.Items.Clear()
            If Me.ddlToInv.Items.Count = 0 Then
                For i As Integer = 0 To listInventoryInTask.Count - 1
                    Me.ddlToInv.Items.Insert(i, listInventoryInTask(i).InventoryName)
                    Me.ddlToInv.Items.Item(i).Value = listInventoryInTask(i).InventoryID
                Next
            End If
        Else
            listShop_Data = ClsWebInventory.Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)
            Me.ddlToInv.Items.Clear()

            If Me.ddlToInv.Items.Count = 0 Then
                For i As Integer = 0 To listShop_Data.Count - 1
                    Me.ddlToInv.Items.Insert(i, listShop_Data(i).ProductLevelName)
                    Me.ddlToInv.Items.Item(i).Value = listShop_Data(i).ProductLevelID
                Next
            End If
        End If
        Me.ddlToInv.Items.Insert(0, "--Select--")
        Me.ddlToInv.Items.Item(0).Value = 0
    End Sub

    ' Purpose  : Disable Button
    Sub DisableButton(ByVal docData As Document_Data)
        '--button for display and hiden
        '1.btnSave
        '2.btnCancel
        '3.btnAppove
        '4.btnSearch

        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"       '--ยืนยันการบันทึก
        ' Attaches the confirm dialogs (texts from SetLanguage) to Save, Approve, Cancel and
        ' Delete. It then sets whether each button is enabled and shown from docData's status and
        ' objInv's permissions. Statuses without a case keep the state from the markup.
        btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"  '--ยืนยันการอนุมัติ
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"    '--ยืนยันการยกเลิก
        btnDelete.Attributes("onclick") = "if (! confirm('" & msgDelete & "')) return false;"    '--ยืนยันการลบ

        Select Case docData.DocumentStatus

            Case 0    '--New Document
                btnCreateDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True

                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                btnResetStockInDocument.Style.Add("display", "none")
            ' With no document only Create and Search are usable, and Create needs
            ' StaffCanPODocument. ShopInfo resets ddlInv to InvId, and every header input is
            ' locked.
            Case -1   '---Initial
                If objInv.StaffCanPODocument = True Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If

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

                txtNote.ReadOnly = True

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
                btnResetStockInDocument.Style.Add("display", "none")


            Case 1     '--Open Document
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False

                ' Approve and Cancel also depend on the staff permissions that objInv reports.
                If objInv.StaffCanApproveDocument = True Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If

                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                btnPrint.Disabled = False
                btnPrint.Style.Add("display", "")
                ddlInv.Enabled = False
                ' The stock reset button is shown only to staff id 1.
                If staffID = 1 Then
                    btnResetStockInDocument.Style.Add("display", "")
                Else
                    btnResetStockInDocument.Style.Add("display", "none")
                End If
            ' Status 2, 3 and 4 documents can no longer be saved or approved; Cancel still depends
            ' on StaffCanCancelDocument, and the inventory stays locked.
            Case 2, 3, 4     '--ApproveDocumnet / CancelDocument
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If


                ddlInv.Enabled = False
                If staffID = 1 Then
                    btnResetStockInDocument.Style.Add("display", "")
                Else
                    btnResetStockInDocument.Style.Add("display", "none")
                End If

            ' Status 99 gets exactly the same setup as statuses 2 to 4.
            Case 99     '--ApproveDocumnet / CancelDocument
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If

                ddlInv.Enabled = False
                If staffID = 1 Then
                    btnResetStockInDocument.Style.Add("display", "")
                Else
                    btnResetStockInDocument.Style.Add("display", "none")
                End If
        End Select
    End Sub

    ' Purpose  : Unit Name
    Sub UnitName(ByVal docData As Document_Data, ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        ' Fills ddlUnit for a material and computes stock and cost for the chosen unit from the
        ' previous calendar month in the document's shop. The chosen unit is selUnitID when it is
        ' above -1, otherwise the unit flagged IsDefault. The results go to txtAmount,
        ' txtPricePerUnit, the stock and cost labels and the hidden fields that later postbacks
        ' read.
        Dim listUnit_Data As New List(Of MaterialUnitForDocDetail_Data)

        Dim unInStock As String = "", price As String = ""

        Me.ddlUnit.Items.Clear()

        Dim selectUnitID As Integer = 0
        Dim selectCost As Decimal = 0D

        Dim dtMaterialCostBeginingStock As New DataTable
        Dim dtMaterialBeginingStock As New DataTable


        Dim ddate As DateTime = Now
        ' The month is taken relative to today, not to the document date. Example: a run in March
        ' reads the 1st to the last day of February, and a run in January reads December of the
        ' year before.
        Dim fddate As DateTime = New Date(ddate.AddMonths(-1).Year, ddate.AddMonths(-1).Month, 1)

        Dim newBeginStockDate As New Date(fddate.Year, fddate.Month, fddate.Day)
        Dim newEndStockDate As New Date(fddate.Year, fddate.Month, Date.DaysInMonth(fddate.Year, fddate.Month))


        Dim MaterialCostBeginingStock As Decimal = 0

        ' If either call fails, both tables may stay empty, and the steps below then treat stock
        ' and cost as zero.
        Try
            dtMaterialCostBeginingStock = ClsWebInventory.Documents.CreateDummyEndingStockAddCostByMaterial(objDB, objCnn, newBeginStockDate, newEndStockDate, docData.DocumentShopID, materialID)
            dtMaterialBeginingStock = ClsWebInventory.Documents.CreateDummyEndingStockByMaterial(objDB, objCnn, newBeginStockDate, newEndStockDate, docData.DocumentShopID, materialID)
        Catch ex As Exception

        End Try

        Dim myFilter As String = ""

        Dim MaterialStock As Decimal = 0
        Dim MaterialAmountBeginingStock As Decimal = 0

        Dim UnitQTY As Decimal = 0
        Dim UnitQTY2 As Decimal = 0

        ' netprice is the month's total cost and qty is the quantity it covers, both in base
        ' units. Only the first row for productid is used, and no row leaves both at 0.
        If dtMaterialCostBeginingStock.Rows.Count > 0 Then
            myFilter = "productid=" & materialID
            Dim rowid As DataRow()
            rowid = dtMaterialCostBeginingStock.Select(myFilter)
            If rowid.GetUpperBound(0) >= 0 Then
                MaterialCostBeginingStock = rowid(0).Item("netprice")
                UnitQTY = rowid(0).Item("qty")
            End If
        Else
            MaterialCostBeginingStock = 0D
            UnitQTY = 0D
        End If

        If dtMaterialBeginingStock.Rows.Count > 0 Then
            myFilter = "productid=" & materialID
            Dim rowid As DataRow()
            rowid = dtMaterialBeginingStock.Select(myFilter)
            If rowid.GetUpperBound(0) >= 0 Then
                MaterialAmountBeginingStock = rowid(0).Item("qty")
            End If
        Else
            MaterialAmountBeginingStock = 0D
        End If
        ' The unit list depends on the line being edited and on the shop passed by the caller,
        ' which callers take from the DocumentShopID query value.
        listUnit_Data = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)

        If listUnit_Data.Count > 0 Then                         '--with material unit
            For i As Integer = 0 To listUnit_Data.Count - 1
                Dim listUnitName As New ListItem
                listUnitName.Text = listUnit_Data(i).UnitLargeName
                listUnitName.Value = listUnit_Data(i).UnitLargeID
                Me.ddlUnit.Items.Add(listUnitName)

                Dim listPrice As Decimal = 0
                Dim listCost As Decimal = 0
                ' selUnitID above -1 means a unit was chosen, on edit or on a unit change, and
                ' only that unit gets the figures. With -1 the default unit gets them. If no unit
                ' matches, the inputs keep their previous text and the labels end up empty.
                If selUnitID > -1 Then                        '--change material unit
                    If listUnit_Data(i).UnitLargeID = selUnitID Then

                        selectUnitID = listUnit_Data(i).UnitLargeID
                        selectCost = listUnit_Data(i).DefaultPrice
                        ' Base quantities are converted into this unit as qty * UnitLargeRatio /
                        ' UnitSmallRatio. Example: with 120 in stock, ratios 1 and 12, and a cost
                        ' row of qty 120 and netprice 600, MaterialStock is 10, UnitQTY2 is 10 and
                        ' listCost is 60.
                        MaterialStock = (MaterialAmountBeginingStock * listUnit_Data(i).UnitLargeRatio) / listUnit_Data(i).UnitSmallRatio
                        UnitQTY2 = (UnitQTY * listUnit_Data(i).UnitLargeRatio) / listUnit_Data(i).UnitSmallRatio

                        unInStock = "<span style=""color:blue;"">" & MaterialStock.ToString("###0.00", InvC) & " " & listUnit_Data(i).UnitLargeName & "</span>"
                        hdfStockOnHand.Value = MaterialStock

                        ' The cost per unit divides the month's net price by the converted
                        ' quantity. When that quantity is 0, the whole net price is shown as the
                        ' cost.
                        If UnitQTY2 > 0D Then
                            listCost = MaterialCostBeginingStock / UnitQTY2
                        Else
                            listCost = MaterialCostBeginingStock
                        End If

                        price = "<span style=""color:blue;"">" & listCost.ToString("###0.00", InvC) & "</span>"


                        Me.txtAmount.Text = MaterialStock.ToString("###0.00", InvC)
                        ' txtPricePerUnit receives a total, stock times cost per unit (600 in the
                        ' example), not a per-unit figure. hdfCurrentCost keeps the same value
                        ' with four decimals.
                        Dim totalPrice As Decimal = MaterialStock * listCost

                        Me.txtPricePerUnit.Text = totalPrice.ToString("###0.00", InvC)


                        Me.hdfCurrentCost.Value = totalPrice.ToString("###0.0000", InvC)
                    End If
                Else
                    ' This branch runs the same calculation as the one above, applied to the unit
                    ' flagged IsDefault.
                    If listUnit_Data(i).IsDefault = True Then
                        selectUnitID = listUnit_Data(i).UnitLargeID
                        selectCost = listUnit_Data(i).DefaultPrice
                        MaterialStock = (MaterialAmountBeginingStock * listUnit_Data(i).UnitLargeRatio) / listUnit_Data(i).UnitSmallRatio
                        UnitQTY2 = (UnitQTY * listUnit_Data(i).UnitLargeRatio) / listUnit_Data(i).UnitSmallRatio

                        unInStock = "<span style=""color:blue;"">" & MaterialStock.ToString("###0.00", InvC) & " " & listUnit_Data(i).UnitLargeName & "</span>"
                        hdfStockOnHand.Value = MaterialStock

                        If UnitQTY2 > 0D Then
                            listCost = MaterialCostBeginingStock / UnitQTY2
                        Else
                            listCost = MaterialCostBeginingStock
                        End If
                        price = "<span style=""color:blue;"">" & listCost.ToString("###0.00", InvC) & "</span>"

                        Me.txtAmount.Text = MaterialStock.ToString("###0.00", InvC)
                        Dim totalPrice As Decimal = MaterialStock * listCost
                        Me.txtPricePerUnit.Text = totalPrice.ToString("###0.00", InvC)


                        Me.hdfCurrentCost.Value = totalPrice.ToString("###0.0000", InvC)
                    End If

                End If
            Next
        Else                                                    '--without material unit
            ' A material without units gets a single -- entry with value -1.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items.Item(0).Value = -1
        End If

        If selectUnitID > 0 Then
            ddlUnit.SelectedValue = selectUnitID
        End If
        ' These label texts are HTML spans; btnSaveMaterial_ServerClick stores them with the line
        ' as ExtraText1 and ExtraText2.
        lbMaterialStock.Text = unInStock
        lbMaterialCost.Text = price
        lbMaterialName.Text = lbMaterialName.Text
        ' The hidden fields carry the material, unit and edited-line ids to the next postback.
        ' ddlUnit_SelectedIndexChanged reads hdfMaterialID and hdfDocDetailID from them.
        hdfMaterialID.Value = materialID

        hdfMaterialUnitID.Value = selectUnitID

        hdfDocDetailID.Value = editDocDetailID
    End Sub

    ''' <summary>
    ''' Handles a typed material code. It reloads the document, looks the code up, and fills the
    ''' name, the amount and the default unit's stock and cost; an unknown code disables saving.
    ''' With ModeEdit on an Initail call the whole report is rendered instead. A failed load falls
    ''' back to the staff's working document.
    ''' </summary>
    Sub InitailMaterialInControl(ByVal actionBy As FocusControl)

        Dim listMaterial_Data As List(Of ListMaterialDetail_Data)
        Dim resultsMessage As String = ""

        Dim selAmount As Decimal = 0D

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultsMessage) Then
            Call DisableButton(docData)
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                Call ShowReport(docData, FocusControl.Initail)
            Else
                listMaterial_Data = SearchMaterialByCodeAndName(docData, Me.txtCode.Text, resultsMessage)
                If listMaterial_Data.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False

                    Me.lbMaterialName.Text = listMaterial_Data(0).MaterialName
                    Me.lbMaterialName.ForeColor = Drawing.Color.Black
                    ' UnitName below replaces this amount with the converted stock when a default
                    ' unit exists.
                    Me.txtAmount.Text = listMaterial_Data(0).AddAmount.ToString("###0.00", InvC)

                    Call UnitName(docData, FocusControl.Code, -1, listMaterial_Data(0).MaterialID, -1, Request.QueryString("DocumentShopID"))

                    If IsNumeric(Me.txtAmount.Text) Then selAmount = CDec(Me.txtAmount.Text)

                Else
                    Me.btnSaveMaterial.Disabled = True

                    Me.lbMaterialName.Text = "No Data"
                    Me.lbMaterialName.ForeColor = Drawing.Color.Red
                    Me.txtAmount.Text = Zero.ToString("###0.00", InvC)
                    Me.txtCode.Focus()
                    Call UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))

                End If
            End If
        Else
            Me.msgResponse.Text = resultsMessage
            Dim newFindDocument As Boolean = False
            Call CheckDocument(staffID, resultsMessage, newFindDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the inputs after the amount or unit changes. It keeps the typed amount, searches
    ''' either txtCode or materialCode (chosen by updateRows), and recalculates with the unit now
    ''' selected in ddlUnit. With ModeEdit the report is rendered with focusControls instead.
    ''' </summary>
    Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim resultsMessage As String = ""

        Dim listMaterial_Data As List(Of ListMaterialDetail_Data)
        Dim searchMaterialCode As String = ""
        Dim selAmount As Decimal = 0D
        If updateRows = False Then
            searchMaterialCode = txtCode.Text
        Else
            searchMaterialCode = materialCode
        End If

        ' CDec requires txtAmount to hold a number at this point.
        selAmount = CDec(txtAmount.Text)

        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultsMessage) Then
            Call DisableButton(docData)
            If Not Request.QueryString("ModeEdit") Is Nothing Then
                Call ShowReport(docData, focusControls)
            Else
                listMaterial_Data = SearchMaterialByCodeAndName(docData, searchMaterialCode, resultsMessage)
                If listMaterial_Data.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False

                    Me.lbMaterialName.Text = listMaterial_Data(0).MaterialName
                    Me.lbMaterialName.ForeColor = Drawing.Color.Black
                    Me.txtAmount.Text = selAmount.ToString("###0.00", InvC)



                    Call UnitName(docData, focusControls, -1, listMaterial_Data(0).MaterialID, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
                    If IsNumeric(Me.txtAmount.Text) Then selAmount = CDec(Me.txtAmount.Text)

                Else
                    Me.btnSaveMaterial.Disabled = True

                    Me.lbMaterialName.Text = "No Data"
                    Me.lbMaterialName.ForeColor = Drawing.Color.Red
                    Me.txtAmount.Text = Zero.ToString("###0.00", InvC)


                    Call UnitName(docData, focusControls, -1, 0, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
                End If

                Select Case focusControls
                    Case FocusControl.Amount
                        ddlUnit.Focus()
                    Case FocusControl.Unit
                        btnSaveMaterial.Focus()
                End Select
            End If
        Else
            Me.msgResponse.Text = resultsMessage
            Dim newFindDocument As Boolean = False
            Call CheckDocument(staffID, resultsMessage, newFindDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)

        End If
    End Sub

    ' Purpose  : Add Material in Document Details
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal extra_text1 As String, ByRef resultText As String) As Boolean
        ' Adds a line through the transfer-request routine. It then writes ExtraText1 as a bound
        ' parameter on the docdetail row whose DocDetailID equals the document's line count.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

            If objInv.AddDocDetailForTransferRequest(docData, materialId, Amount, UnitId, resultText) <> True Then
                Return False
            Else
                '--Product Type
                Dim extraParams As New Dictionary(Of String, Object)
                extraParams.Add("@ExtraText1", extra_text1)
                ExecuteWithParameters("update docdetail set ExtraText1=@ExtraText1 where DocDetailID=" & docData.DocDetailList.Count & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, extraParams)
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ' Purpose  : Add Material in Document Details
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal OldAmount As Decimal, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal OldPrice As Decimal, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal extra_text1 As String, ByVal extra_text2 As String, ByRef resultText As String) As Boolean
        ' Writes one material entry as two linked docdetail rows. The anchor row negates the
        ' status-2, type-10 document dated on the first of this document's month for the same
        ' material and shop; the second row holds the user's amount and total. Both share
        ' AdjustLinkGroup, which is the anchor's own DocDetailID, and ShowReport,
        ' DeleteMaterialInDocDetail and the stock reset rely on that.
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then

            Dim selAdjustLinkGroup As Integer = 0
            Dim d1 As DateTime
            Dim selDate As DateTime


            Dim selMaterialCostByDate As New DataTable
            Dim MaterialCostByDate As Decimal = 0D
            Dim MaterialQtyByDate As Decimal = 0D
            Dim unitsmallamount As Decimal = 0D
            Dim MySql As String = ""

            Dim materialCost As Decimal = 0D
            Dim materialAmount As Decimal = 0D


            Dim chk As Integer = 0
            Dim AmtCons As Decimal = 0.3D


            Dim divPrice As Decimal = 0D

            Dim createNegateDocumentDate As System.DateTime
            Dim DocumentStartDate As DateTime
            Dim MaterialNetPrice As Decimal = 0D

            selMaterialCostByDate = New DataTable
            ' If that document or its line is missing, the exception is swallowed and the anchor
            ' row is written with zero amount and price.
            Try
                createNegateDocumentDate = docData.DocumentDate
                DocumentStartDate = New Date(createNegateDocumentDate.Year, createNegateDocumentDate.Month, 1)

                MySql = ""
                MySql = "SELECT dd.ProductAmount,dd.ProductPricePerUnit,dd.unitname,dd.unitid,dd.productnetprice " &
                        "FROM document d INNER JOIN docdetail dd ON d.documentid=dd.documentid AND d.shopid=dd.shopid " &
                        "WHERE d.documentdate=" & Utilitys.FormatDate(DocumentStartDate) & " AND d.documenttypeid=10 AND d.documentStatus=2 " &
                        "AND dd.ProductID=" & materialId & " AND d.shopid=" & docData.DocumentShopID
                selMaterialCostByDate = objDB.List(MySql, objCnn)

                MaterialCostByDate = CDec(selMaterialCostByDate.Rows(0).Item("ProductPricePerUnit"))
                MaterialNetPrice = CDec(selMaterialCostByDate.Rows(0).Item("productnetprice"))

                MaterialQtyByDate = CDec(selMaterialCostByDate.Rows(0).Item("ProductAmount"))
            Catch ex As Exception

            End Try

            ' The amount and the price per unit are negated by subtracting them from zero.
            If objInv.AddDocDetailForRODocument(docData, materialId, 0D - MaterialQtyByDate, UnitId, 0D - MaterialCostByDate, 0D, 0D, 0, resultText) <> True Then
                Return False
            Else
                Dim dtMaxDocdetailID As New DataTable
                ' The largest docdetailid of the document is taken as the row just inserted. It
                ' gets the negated net price and becomes its own link group, which marks it as an
                ' anchor.
                dtMaxDocdetailID = objDB.List("SELECT MAX(docdetailid)as maxDocdetailID FROM docdetail WHERE DocumentID=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)
                objDB.sqlExecute("update docdetail set productnetprice=" & (0D - MaterialNetPrice) & ",AdjustLinkGroup=" & dtMaxDocdetailID.Rows(0).Item("maxDocdetailID") & " where DocDetailID=" & dtMaxDocdetailID.Rows(0).Item("maxDocdetailID") & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)
                selAdjustLinkGroup = dtMaxDocdetailID.Rows(0).Item("maxDocdetailID")

                ' divPrice is the per-unit price of the given total, and MaterialNetPrice gives
                ' the total the sign of Amount. Example: price 600 and Amount -10 give divPrice
                ' -60 and net -600; Amount 10 gives 60 and 600; Amount 0 keeps 600 for both.
                If Amount = 0D Then
                    MaterialNetPrice = price

                    divPrice = price / 1D
                Else
                    divPrice = price / Amount

                    MaterialNetPrice = (price / Math.Abs(Amount)) * Amount
                End If


                If objInv.AddDocDetailForRODocument(docData, materialId, Amount, UnitId, divPrice, 0D, 0D, 0, resultText) <> True Then Return False

                ' Queried again to find the second row. It receives the signed net price, the
                ' label texts as ExtraText1 and ExtraText2 and the anchor's link group.
                dtMaxDocdetailID = objDB.List("SELECT MAX(docdetailid)as maxDocdetailID FROM docdetail WHERE DocumentID=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)
                Dim extraParams As New Dictionary(Of String, Object)
                extraParams.Add("@ExtraText1", extra_text1)
                extraParams.Add("@ExtraText2", extra_text2)
                ExecuteWithParameters("update docdetail set productnetprice=" & MaterialNetPrice & ",ExtraText1=@ExtraText1,ExtraText2=@ExtraText2,AdjustLinkGroup=" & selAdjustLinkGroup & " where DocDetailID=" & dtMaxDocdetailID.Rows(0).Item("maxDocdetailID") & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, extraParams)
                Return True

            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Updates a line through the transfer-request routine, then writes ExtraText1 as a bound
    ''' parameter on the docdetail row numbered indexList + 1.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal extra_text1 As String, ByRef resultText As String) As Boolean
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
            If objInv.UpdateDocDetailForTransferRequest(docData, indexList, materialId, Amount, UnitId, resultText) <> True Then
                Return False
            Else
                Dim extraParams As New Dictionary(Of String, Object)
                extraParams.Add("@ExtraText1", extra_text1)
                ExecuteWithParameters("update docdetail set ExtraText1=@ExtraText1 where DocDetailID=" & (indexList + 1) & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, extraParams)
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Updates only the user row of a pair, at indexList, which comes from hdfIndexList set by
    ''' ShowReport; the anchor row is left unchanged. divPrice and the signed net price follow the
    ''' same rule and examples as in AddMaterialInDocDetial.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Amount As Decimal, ByVal UnitId As Integer, ByVal price As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal extra_text1 As String, ByRef resultText As String) As Boolean
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
            Dim MaterialNetPrice As Decimal = 0D
            Dim divPrice As Decimal = 0D
            If Amount = 0D Then
                MaterialNetPrice = price
                divPrice = price / 1D
            Else
                divPrice = price / Amount
                MaterialNetPrice = (price / Math.Abs(Amount)) * Amount
            End If

            If objInv.UpdateDocDetailForRODocument(docData, indexList, materialId, Amount, UnitId, divPrice, discountAmount, discountPercent, vatType, resultText) <> True Then
                Return False
            Else
                ' The net price is written to the DocDetailID found at indexList in the freshly
                ' loaded list.
                objDB.sqlExecute("update docdetail set productnetprice=" & MaterialNetPrice & " where DocDetailID=" & docData.DocDetailList(indexList).DocDetailID & " and documentid=" & docData.DocumentID & " and shopid=" & docData.DocumentShopID, objCnn)
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs a non-query on objCnn with each dictionary entry bound by name, so text such as label
    ''' markup and unit names reaches the database as parameters. It opens the connection first if
    ''' it is not open.
    ''' </summary>
    Private Sub ExecuteWithParameters(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object))
        Using cmd As New MySqlCommand(sql, objCnn)
            For Each p As KeyValuePair(Of String, Object) In parameters
                cmd.Parameters.AddWithValue(p.Key, p.Value)
            Next
            If objCnn.State <> ConnectionState.Open Then objCnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every docdetail row in each listed AdjustLinkGroup, so an anchor row and its user
    ''' row go together. The document and shop ids come from the query string, and True is returned
    ''' once the document has loaded.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(CInt(Request.QueryString("DocumentShopID")), CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("OldDocumentShopID")), CInt(Request.QueryString("OldDocumentID")), resultText) Then
            For i As Integer = 0 To docDetailId.Length - 1
                objDB.sqlExecute("DELETE FROM docdetail where adjustlinkgroup=" & docDetailId(i) & " and documentid=" & CInt(Request.QueryString("DocumentID")) & " and shopid=" & CInt(Request.QueryString("DocumentShopID")), objCnn)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks a material up by code within docData's context. The list comes back empty when nothing
    ''' matches, and callers use only the first entry.
    ''' </summary>
    Function SearchMaterialByCodeAndName(ByVal docData As Document_Data, ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim materialList As New List(Of POSInventoryPOROModule.ListMaterialDetail_Data)

        Call objInv.Material_GetMaterialByCode(searchCode, docData, materialList, resultText)

        Return materialList
    End Function

    ''' <summary>
    ''' Joins first and last name with two spaces; a failed lookup gives an empty string.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim staffData As ClsWebInventory.Staff_Data
        Dim resultText As String = ""
        Dim staffName As String = ""
        If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, staffData, resultText) Then
            staffName = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            staffName = ""
        End If
        Return staffName
    End Function

    ''' <summary>
    ''' Creates a new document of DocumentTypeID in docData for ddlInv's inventory, or for InvId
    ''' when -1 is selected. The hidden id fields are refreshed whether creation succeeds or fails.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String, ByVal documentdate As System.DateTime) As Boolean
        Dim selInvID As Integer = 0
        Dim selshopid As Integer = 0
        If ddlInv.SelectedValue = -1 Then
            selInvID = InvId
        Else
            selInvID = ddlInv.SelectedValue
        End If
        If objInv.AddReduce_NewDocument(DocumentTypeID, selInvID, docData, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates the document through the same module call and inventory choice as the other
    ''' overload; the Action=4 path in Page_Load uses it.
    ''' </summary>
    Function CreateNewDocument(ByVal documentId As Integer, ByVal documentShopId As Integer, ByVal documentStatusId As Integer, ByVal refDocumentShopID As Integer, ByRef resultText As String) As Boolean
        Dim getdate As Date = Date.Now
        Dim selInvID As Integer = 0
        Dim selshopid As Integer = 0
        If ddlInv.SelectedValue = -1 Then
            selInvID = InvId
        Else
            selInvID = ddlInv.SelectedValue
        End If

        If objInv.AddReduce_NewDocument(DocumentTypeID, selInvID, docData, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ' Purpose  : บันทึกเอกสาร
    Function SaveDocument(ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal DocumentDate As DateTime, ByVal note As String, ByVal invoiceNo As String, ByVal DueDate As DateTime, ByRef resultText As String) As Boolean
        ' Saves the header through SaveTransferOrRequestDocumentDataIntoDB, with invoiceNo passed
        ' after DueDate, and refreshes the hidden ids in both outcomes.
        If objInv.SaveTransferOrRequestDocumentDataIntoDB(docData, inventoryID, toInventoryID, DocumentDate, note, DueDate, invoiceNo, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ' Purpose  : ยกเลิกเอกสาร  
    Function CancelDocment(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
        ' After a successful cancel, every type-53 document whose DocumentIDRef and DocIDRefShopID
        ' point at this document is set to status 99. That is the type that
        ' AutoCreateAdjustEndingStockDocument creates on approval.
        If objInv.CancelDocument(docData, staffID, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            objDB.sqlExecute("UPDATE document SET documentstatus=99 WHERE documenttypeid=53 AND DocumentIDRef=" & Me.docData.DocumentID & " AND DocIDRefShopID=" & Me.docData.DocumentShopID, objCnn)
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    ' Purpose  : อนุมัติเอกสารกรณี ขาย
    Function ApproveDocument(ByRef docData As Document_Data, ByRef resultText As String) As Boolean
        ' Approval runs in three steps: check or move the approval date, approve with that date,
        ' then create the follow-up document. The follow-up result is not checked, so True means
        ' only that the approval itself succeeded.
        Dim newDocumentDate As System.DateTime

        If CheckApproveDateDocument(docData, newDocumentDate, resultText) <> True Then
            Return False
        Else
            If objInv.ApproveDirectRODocumentData(docData, newDocumentDate, resultText) <> True Then
                Me.hdfDocumentID.Value = docData.DocumentID
                Me.hdfDocumentShopID.Value = docData.DocumentShopID
                Return False
            Else
                Me.hdfDocumentID.Value = docData.DocumentID
                Me.hdfDocumentShopID.Value = docData.DocumentShopID
                Call AutoCreateAdjustEndingStockDocument(docData, resultText)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates a follow-up document of type 53 from the approved document in the same shop, saves
    ''' it and approves it. It is dated on the last day of the month before the document date and
    ''' carries the note, due date and document number. Example: a document dated in March gives a
    ''' follow-up dated on the last day of February. Returns False when creation or saving fails.
    ''' </summary>
    Function AutoCreateAdjustEndingStockDocument(ByVal docData As Document_Data, ByRef resultText As String) As Boolean
        Dim isComplete As Boolean = False

        Dim dateMonth As System.DateTime = docData.DocumentDate

        Dim newDocument As New Document_Data

        Dim newBeginStockDate As Date
        Dim newEndStockDate As Date
        newBeginStockDate = New Date(dateMonth.AddMonths(-1).Year, dateMonth.AddMonths(-1).Month, 1)
        newEndStockDate = New Date(newBeginStockDate.Year, newBeginStockDate.Month, Date.DaysInMonth(newBeginStockDate.Year, newBeginStockDate.Month))

        If objInv.NewRODocumentFromPO(53, docData.DocumentID, docData.DocumentShopID, 2, docData.DocumentShopID, newDocument, resultText) = True Then
            If objInv.SaveTransferOrRequestDocumentDataIntoDB(newDocument, docData.DocumentShopID, docData.DocumentShopID, newEndStockDate, docData.DocumentNote, docData.DueDate, docData.DocumentNumber, resultText) = True Then
                Call objInv.ApprovePODocumentData(newDocument, staffID, resultText)
                isComplete = True
            Else
                isComplete = False
            End If
        Else
            isComplete = False
        End If
        Return isComplete
    End Function

    ' Purpose  : ตรวจสอบวันที่ อนุมัติเอกสาร ว่าตรงกับช่วงปิดเดือนการบัญชีหรือยัง ถ้าผ่านให้ใช้วันที่ของวันนี้ เพื่ออนุมัติ
    Function CheckApproveDateDocument(ByRef docData As Document_Data, ByRef newDocumentDate As Date, ByRef resultText As String) As Boolean
        ' When the date check fails, newDocumentDate is reset to the document date. When it
        ' passes, the date returned by the check is kept, and it may differ from the document
        ' date.
        If objInv.Document_CheckValidDateForApproveDocument(docData, newDocumentDate, resultText) <> True Then
            newDocumentDate = docData.DocumentDate

            Return False
        Else
            If docData.DocumentDate = newDocumentDate Then
                newDocumentDate = docData.DocumentDate
            Else
                newDocumentDate = newDocumentDate
            End If
            Return True
        End If
    End Function

    ' Purpose  : เช็คจำวนวนในสต๊อก ก่อน อนุมัติเอกสาร
    Function CheckMaterialInSockForTransfer(ByVal docData As Document_Data, ByRef dtMaterialInStock As List(Of MaterialTransferAndCurrentAmount_Data)) As Boolean
        ' Returns the module's stock check result; the module fills dtMaterialInStock.
        If objInv.CheckMaterialInStockEnoughForTransferDocument(docData, dtMaterialInStock) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Purpose  : ค้นหาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
    Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As Document_Data) As Boolean
        ' Looks up this staff's in-progress document of DocumentTypeID into docData. A found
        ' document with status 0 is cancelled and rendered straight away. The hidden ids are
        ' updated whether or not the search succeeds.
        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, foundDocument, docData, resultText) = True Then
            If docData.DocumentStatus = 0 Then
                Call objInv.CancelDocument(docData, resultText)
                Call ShowReport(docData, FocusControl.Initail)
            End If
            Me.hdfDocumentID.Value = docData.DocumentID

            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID

            Return False
        End If
    End Function

    ' Purpose  : โหลดข้อมรูลสินค้าตามประเภทเอกสาร
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        ' Loads the document and its lines into the docData field, passing the old ids on to
        ' LoadDocumentDetail. The hidden ids are refreshed from docData in both outcomes, so after
        ' a failure they hold whatever the call left in it.
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docData, resultText) = True Then
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return True
        Else
            Me.hdfDocumentID.Value = docData.DocumentID
            Me.hdfDocumentShopID.Value = docData.DocumentShopID
            Return False
        End If
    End Function

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Closes the connection opened in Page_Load at the end of every request.
        objCnn.Close()
    End Sub

    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocument.ServerClick
        ' Creates a document and redirects to Action=1 with its ids. On failure it renders the
        ' working document and then also redirects to Action=1, using whatever ids the hidden
        ' fields hold at that point.
        Dim resultText As String = ""
        Dim setdate As New Date(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
        If CreateNewDocument(resultText, setdate) = True Then
            Dim newFindDocument As Boolean = False
            Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=1&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
        Else
            Me.msgResponse.Text = resultText

            ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
            Dim newFindDocument As Boolean = False
            Call CheckDocument(staffID, resultText, newFindDocument, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
            Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=1&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
        End If
    End Sub

    ' Purpose  : เมื่อกดบันทึก
    Protected Sub btnSave_ServerClick(sender As Object, e As EventArgs) Handles btnSave.ServerClick     '--Done
        Dim resultText As String = ""
        Dim resultTexts(2) As String
        Dim DocumentDate As New Date(CInt(Me.RdoDocs_DdlYear.SelectedValue), CInt(Me.RdoDocs_DdlMonth.SelectedValue), CInt(Me.RdoDocs_DdlDay.SelectedValue))
        Dim DueDate As DateTime

        Dim docTemId As Integer = 0
        Dim docTemShopId As Integer = 0

        ' Without Action, or with Action 1, the ids come from the hidden fields set by the last
        ' render; otherwise they come from the query string, and an absent value stays 0.
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docTemId = CInt(Me.hdfDocumentID.Value)
            docTemShopId = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docTemId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docTemShopId = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        Dim newFindDocument As Boolean = False


        If LoadNewDocument(docTemShopId, docTemId, 0, 0, resultText) Then
            ' A due date is built only when day, month and year are all chosen; otherwise DueDate
            ' keeps its default value.
            If CInt(Me.RdoDues_DdlDay.SelectedValue) > -1 And CInt(Me.RdoDues_DdlMonth.SelectedValue) > -1 And CInt(Me.RdoDues_DdlYear.SelectedValue) > -1 Then
                DueDate = New Date(CInt(Me.RdoDues_DdlYear.SelectedValue), CInt(Me.RdoDues_DdlMonth.SelectedValue), CInt(Me.RdoDues_DdlDay.SelectedValue))
            End If
            ' Single quotes and equals signs are removed from the note before saving. Success
            ' opens the document in Action=2 for adding lines.
            If SaveDocument(ddlInv.SelectedValue, ddlToInv.SelectedValue, DocumentDate, txtNote.Text.Replace("'", "").Replace("=", ""), "", DueDate, resultText) <> True Then
                Me.msgResponse.Text = resultText

                Call CheckDocument(staffID, resultText, newFindDocument, docData)
                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)
            Else
                Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
            End If
        End If

    End Sub

    ' Purpose  : เมื่อกดยกเลิก
    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As EventArgs) Handles btnCancelDocment.ServerClick    '--Done
        Dim resultText As String = ""

        Dim docTemId As Integer = 0
        Dim docTemShopId As Integer = 0

        ' Picks the document ids by the same rule as btnSave_ServerClick.
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docTemId = CInt(Me.hdfDocumentID.Value)
            docTemShopId = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docTemId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docTemShopId = CInt(Request.QueryString("DocumentShopID"))
            End If

        End If

        If LoadNewDocument(docTemShopId, docTemId, 0, 0, resultText) Then

            ' CancelDocment also sets the type-53 follow-up documents to 99. Success reopens the
            ' document in Action=2.
            If CancelDocment(docData, resultText) <> True Then

                Me.msgResponse.Text = resultText
                Dim newFindDocument As Boolean = False
                Call CheckDocument(staffID, resultText, newFindDocument, docData)

                Call DisableButton(docData)
                Call ShowReport(docData, FocusControl.Initail)

            Else
                Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
            End If
        End If
    End Sub

    ' Purpose  : เมื่อกดค้นหา
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick     '--Done
        Dim sScript As String = ""
        ' Opens the document search in a new window with the current ids and context; the script
        ' runs on page load.
        sScript = "window.open('SearchDocument.aspx?RequestFormID=AddReduceMonthlyStockAndCost_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", sScript, True)
    End Sub


    ' Purpose  : เมื่อกดค้นหา รหัสสินค้า
    Protected Sub txtCode_TextChanged(sender As Object, e As EventArgs) Handles txtCode.TextChanged
        ' Typing a code triggers a full reload of the document followed by a lookup of that
        ' material.
        Call InitailMaterialInControl(FocusControl.Code)
    End Sub

    ' Purpose  : เมื่อเลือก หน่วยสินค้า
    Protected Sub ddlUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim resultText As String = ""
        Dim docTemId As Integer = 0
        Dim docTemShopId As Integer = 0
        ' Picks the document ids by the same rule as btnSave_ServerClick.
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docTemId = CInt(Me.hdfDocumentID.Value)
            docTemShopId = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docTemId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docTemShopId = CInt(Request.QueryString("DocumentShopID"))
            End If

        End If

        If LoadNewDocument(docTemShopId, docTemId, 0, 0, resultText) Then
            ' Recalculates stock and cost for the newly selected unit, using the material and line
            ' ids stored by the last UnitName call.
            Call UnitName(docData, FocusControl.Price, CInt(hdfDocDetailID.Value), CInt(hdfMaterialID.Value), ddlUnit.SelectedValue, CInt(Request.QueryString("DocumentShopID")))
        End If
    End Sub

    ' Purpose  : ปุ่มบันทึกสินค้า 
    Protected Sub btnSaveMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSaveMaterial.ServerClick
        ' A non-numeric amount or price is read as 0. Action 2 adds a new linked pair, Action 3
        ' updates the edited line, and any other Action does nothing. Success returns to the
        ' Action=2 list.
        Try
            Dim resultText As String = ""

            Dim amount As Decimal = 0.0
            Dim unit As Integer = 0
            Dim price As Decimal = 0.0
            Dim discount_amount As Decimal = 0.0
            Dim discount_percent As Decimal = 0.0
            Dim vat_type As Integer = 0
            If IsNumeric(txtAmount.Text) Then amount = CDec(txtAmount.Text)
            If IsNumeric(txtPricePerUnit.Text) Then price = CDec(txtPricePerUnit.Text)
            Dim newFindDocument As Boolean = False
            If Request.QueryString("Action") = 2 Then                                           '--create new material 
                ' The stock and cost label markup is stored with the line, together with the stock
                ' and cost values kept in the hidden fields.
                If AddMaterialInDocDetial(CInt(hdfMaterialID.Value), CDec(hdfStockOnHand.Value), amount, _
                                       CInt(ddlUnit.SelectedValue), CDec(hdfCurrentCost.Value), price, 0D, 0D, 0, lbMaterialStock.Text, lbMaterialCost.Text, resultText) Then
                    Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    Me.msgResponse.Text = resultText

                    ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)

                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                ' hdfIndexList holds the list index of the edited line, which ShowReport set when
                ' it rendered the edit row.
                If UpdateMaterialInDocDetial(CInt(hdfIndexList.Value), CInt(hdfMaterialID.Value), amount, CInt(ddlUnit.SelectedValue), _
                                             price, 0D, 0D, 0, lbMaterialStock.Text, resultText) Then
                    Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                Else
                    Me.msgResponse.Text = resultText

                    ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)

                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                End If
            End If
        Catch ex As Exception
            ' Response.Redirect inside the Try raises ThreadAbortException, which this Catch sees;
            ' the runtime raises it again afterwards, so the redirect still completes.
            Me.msgResponse.Text = ex.Message
        End Try
    End Sub

    Protected Sub btnCancelMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnCancelMaterial.ServerClick   '--Done
        ' Leaves line editing and returns to the Action=2 list of the same document.
        Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
    End Sub

    ' Purpose  : เมื่อกดปุ่มบันทึกและอนุมัติ 
    Protected Sub btnAppove_ServerClick(sender As Object, e As EventArgs) Handles btnAppove.ServerClick      '--Done
        ' Loads the document and approves it only if it has at least one line. Success reopens it
        ' in Action=2; a failure shows the message and renders the staff's working document.
        Dim resultText As String = ""

        Dim docTemId As Integer = 0
        Dim docTemShopId As Integer = 0
        Dim dt As New DataTable
        Dim sSQL As String = ""
        Dim allowTranferWhenNoMaterialInStock As Integer = 2  '--AllowTranferWhenNoMaterialInStock --> 1:มีการาคุมสต๊อก 2:ไม่มี
        '--1 คือ การควบคุมสต๊อก
        '--2 คือ แบบไม่คุมสต๊อก
        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            docTemId = CInt(Me.hdfDocumentID.Value)
            docTemShopId = CInt(Me.hdfDocumentShopID.Value)
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                docTemId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                docTemShopId = CInt(Request.QueryString("DocumentShopID"))
            End If

        End If
        sSQL = "select AllowTranferWhenNoMaterialInStock from property"
        Try
            dt = objDB.List(sSQL, objCnn)
            If dt.Rows.Count > 0 Then
                allowTranferWhenNoMaterialInStock = CInt(dt.Rows(0).Item("AllowTranferWhenNoMaterialInStock"))
            End If
        Catch ex As Exception
            allowTranferWhenNoMaterialInStock = 2
        End Try

        Dim newFindDocument As Boolean = False

        Dim dtMaterialInStock As New List(Of MaterialTransferAndCurrentAmount_Data)

        If LoadNewDocument(docTemShopId, docTemId, 0, 0, resultText) Then
            ' A document with no lines is not approved; the localized alert is shown instead.
            If docData.DocDetailList.Count > 0 Then
                If ApproveDocument(docData, resultText) <> True Then
                    Me.msgResponse.Text = resultText

                    ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)

                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                End If
            Else
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & Me.msgCheckMaterial & "');", True)
            End If
        End If
    End Sub

    ' Purpose  : เมื่อกดปุ่มลบ 
    Protected Sub btnDelete_ServerClick(sender As Object, e As EventArgs) Handles btnDelete.ServerClick
        Dim check As String = "", resultText As String = ""
        Dim i As Integer

        Dim DocDel() As Integer, i1() As String
        Dim m As Integer
        Dim newFindDocument As Boolean

        ' The row checkboxes all share the name chk, so the posted value is the checked values
        ' joined by commas. Example: 3,7 becomes {3, 7}, and ReDim Preserve grows the array by one
        ' for each value.
        check = Request.Form("chk")
        Dim p As String = ""
        If check <> "" Then
            p = check
            If p.IndexOf(",") >= 0 Then
                i1 = p.Split(",")
                ReDim DocDel(-1)
                For m = 0 To i1.Length - 1
                    ReDim Preserve DocDel(DocDel.Length)
                    DocDel(DocDel.Length - 1) = CType(i1(m), Integer)
                Next
            Else
                ReDim DocDel(-1)
                ReDim Preserve DocDel(DocDel.Length)
                DocDel(DocDel.Length - 1) = CType(p, Integer)
            End If
        Else
            ' With nothing ticked the array still ends up with one element, 0, so DocDel.Count is
            ' never 0 and the delete runs for link group 0 under Action 2 or 3.
            ReDim DocDel(-1)
            ReDim Preserve DocDel(DocDel.Length)
        End If

        If DocDel.Count > 0 Then
            ' Action 2 and Action 3 delete the same way; both return to the Action=2 list on
            ' success.
            If Request.QueryString("Action") = 2 Then
                If DeleteMaterialInDocDetail(DocDel, resultText) <> True Then
                    Me.msgResponse.Text = resultText
                    ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)

                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                End If
            ElseIf Request.QueryString("Action") = 3 Then
                If DeleteMaterialInDocDetail(DocDel, resultText) <> True Then
                    Me.msgResponse.Text = resultText

                    ' หาเอกสารที่ค้างอยู่ในขั้นตอนการทำงาน
                    Call CheckDocument(staffID, resultText, newFindDocument, docData)

                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("AddReduceMonthlyStockAndCost_New.aspx?Action=2&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url)
                End If
            End If
        End If
    End Sub

    Protected Sub ddlInv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlInv.SelectedIndexChanged
        ' Changing the source inventory rebuilds the target list for it, placeholder included.
        ToShopInfo(0, ddlInv.SelectedValue)
    End Sub

    ' Purpose  : เมื่อกดค้นหาเอกสาร แจ้งโอนสินค้า
    Protected Sub btnSearchRequestDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSearchRequestDocument.ServerClick
        Dim sScript As String = ""
        ' Opens the search for documents to build from in a new window, with Action=4 and the
        ' selected source and target inventories.
        sScript = "window.open('SearchDocumentPrefinish.aspx?Action=4&RequestFormID=AddReduceMonthlyStockAndCost_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", sScript, True)
    End Sub

    ' Purpose  : เปิดหน้าแสดง รายงาน
    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick
        Dim sScript As String = ""
        Dim viewrtp As Integer = 1
        ' Opens the report in a new window with ViewRPT=1, the document ids and the selected
        ' inventory.
        sScript = "window.open('Report/CRReportTransferWithCostDocument.aspx?ViewRPT=" & viewrtp & "&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", sScript, True)
    End Sub

    ' Purpose  : เปิดหน้าค้นหา  สินค้า 
    Protected Sub btnSearchMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSearchMaterial.ServerClick   '--Done
        ' The material search popup receives the current Action together with the document ids and
        ' context.
        If checkConHQ = True Then
            Dim sScript As String = ""
            sScript = "window.open('SearchMaterials.aspx?Action=" & Request.QueryString("Action") & "&RequestFormID=AddReduceMonthlyStockAndCost_New&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", sScript, True)

        End If
    End Sub

    ' Purpose  : ไม่บันทึกอะไร แค่เรียกดูของเก่าเท่านั้น
    Protected Sub btnCreateDocumentfromTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick    '--Done
        Dim sScript As String = ""
        ' Opens the summary page with Load=4 and selInvID fixed at 1; nothing is saved here.
        sScript = "window.open('SummaryAddReduceMonthlyStockAndCost_New.aspx?Load=4&DocumentID=" & Me.hdfDocumentID.Value & "&DocumentShopID=" & Me.hdfDocumentShopID.Value & pms_url & "&selInvID=1" & "','_blank','location=1,status=1,scrollbars=1,width=800,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", sScript, True)
    End Sub

    Protected Sub btnResetStockInDocument_ServerClick(sender As Object, e As EventArgs) Handles btnResetStockInDocument.ServerClick
        ' Rebuilds the document's anchor rows, those where docdetailid equals adjustlinkgroup,
        ' from the current status-2, type-10 document dated on the first of the document's month.
        ' Each anchor keeps its ids, unit, tax type and group but gets the negated counted amount,
        ' price per unit, small-unit amount and net price. A product with no counted row gets
        ' zeros.
        Dim ShopDocumentID As Integer = CInt(Request.QueryString("DocumentShopID"))
        Dim DocumentID As Integer = CInt(Request.QueryString("DocumentID"))
        Dim OldShopDocumentID As Integer = CInt(Request.QueryString("OldDocumentShopID"))
        Dim OldDocumentID As Integer = CInt(Request.QueryString("OldDocumentID"))
        Dim resultText As String = ""
        If LoadNewDocument(ShopDocumentID, DocumentID, OldShopDocumentID, OldDocumentID, resultText) Then
            Dim dtdetial As New DataTable
            Dim dtcounting As New DataTable
            Try
                Dim newBeginStockDate As Date

                Dim netBeginStockDate As Date = docData.DocumentDate

                newBeginStockDate = New Date(netBeginStockDate.Year, netBeginStockDate.Month, 1)
                dtcounting = objDB.List("SELECT dd.* FROM document d INNER JOIN docdetail dd ON d.documentid=dd.documentid and d.shopid=dd.shopid WHERE d.documenttypeid=10 and d.documentdate=" & Utilitys.FormatDate(newBeginStockDate) & " AND d.shopid=" & docData.DocumentShopID & " AND d.documentstatus=2", objCnn)
                Dim sql As String = ""
                sql = "SELECT * FROM docdetail WHERE DocumentID=" & docData.DocumentID & " AND ShopID=" & docData.DocumentShopID & " AND docdetailid=adjustlinkgroup"
                dtdetial = objDB.List(sql, objCnn)
                Dim sqlUpdate As New System.Text.StringBuilder
                Dim insertParams As New Dictionary(Of String, Object)
                Dim myFilter As String = ""
                If dtdetial.Rows.Count > 0 Then
                    For k As Integer = 0 To dtdetial.Rows.Count - 1
                        Dim dordercost As Decimal = 0D
                        Dim dorderamount As Decimal = 0D
                        Dim dnetprice As Decimal = 0D
                        Dim ddamount As Decimal = 0D

                        myFilter = "productid=" & dtdetial.Rows(k).Item("productid")
                        Dim rowid As DataRow()
                        rowid = dtcounting.Select(myFilter)
                        If rowid.GetUpperBound(0) >= 0 Then

                            dorderamount = CDec(rowid(0)("productamount"))
                            dordercost = CDec(rowid(0)("productpriceperunit"))

                            ddamount = CDec(rowid(0)("unitsmallamount"))
                            dnetprice = CDec(rowid(0)("productnetprice"))
                        End If

                        Dim unitNameParam As String = "@unitname" & k
                        insertParams.Add(unitNameParam, dtdetial.Rows(k).Item("unitname").ToString())
                        ' A single multi-row INSERT is built: the first row adds the column list
                        ' and later rows append ,(...). Unit names are bound as @unitname0,
                        ' @unitname1 and so on.
                        If k = 0 Then
                            sqlUpdate.Append("INSERT INTO docdetail(docdetailid,documentid,shopid,productid,productunit,productamount,productpriceperunit,producttaxtype,unitname,unitsmallamount,unitid,productnetprice,adjustlinkgroup)")
                            sqlUpdate.Append("VALUES(" & dtdetial.Rows(k).Item("docdetailid") & "," & dtdetial.Rows(k).Item("documentid") & "," & dtdetial.Rows(k).Item("shopid") & "," & dtdetial.Rows(k).Item("productid") & "," & dtdetial.Rows(k).Item("productunit") & "," & -dorderamount & "," & -dordercost & "," & dtdetial.Rows(k).Item("producttaxtype") & "," & unitNameParam & "," & -ddamount & "," & dtdetial.Rows(k).Item("unitid") & "," & -dnetprice & "," & dtdetial.Rows(k).Item("adjustlinkgroup") & ")")
                        Else
                            sqlUpdate.Append(",(" & dtdetial.Rows(k).Item("docdetailid") & "," & dtdetial.Rows(k).Item("documentid") & "," & dtdetial.Rows(k).Item("shopid") & "," & dtdetial.Rows(k).Item("productid") & "," & dtdetial.Rows(k).Item("productunit") & "," & -dorderamount & "," & -dordercost & "," & dtdetial.Rows(k).Item("producttaxtype") & "," & unitNameParam & "," & -ddamount & "," & dtdetial.Rows(k).Item("unitid") & "," & -dnetprice & "," & dtdetial.Rows(k).Item("adjustlinkgroup") & ")")
                        End If

                    Next
                    If Not sqlUpdate.ToString = "" Then
                        ' The old anchors are deleted and the new ones inserted with the same ids
                        ' inside one transaction, and then the document's update time is set to
                        ' now.
                        Using tran As MySqlTransaction = objCnn.BeginTransaction()
                            objDB.sqlExecute("delete FROM docdetail WHERE DocumentID=" & docData.DocumentID & " AND ShopID=" & docData.DocumentShopID & " AND docdetailid=adjustlinkgroup", objCnn)
                            ExecuteWithParameters(sqlUpdate.ToString, insertParams)
                            objDB.sqlExecute("update document set updatedate=" & Utilitys.FormatDateTime(Date.Now) & " WHERE DocumentID=" & docData.DocumentID & " AND ShopID=" & docData.DocumentShopID, objCnn)
                            tran.Commit()
                        End Using
                        Me.lbCheckCountingStock.Text = "ปรับปรุ่งเรียบร้อยแล้ว"
                    End If
                End If
            Catch ex As Exception
                ' Any error, including one from the transaction, is shown in the stock-note label
                ' in place of the success text.
                Me.lbCheckCountingStock.Text = ex.Message
            End Try
        End If
    End Sub
End Class
