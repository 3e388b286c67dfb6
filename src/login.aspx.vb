' Stand-in for the back office sign-in and menu (not part of the page "Adjust Ending Stock"):
' it signs a staff member of the seeded staff table in and opens the page with the query values
' that the back office menu hands on.
Imports ClsWebInventory
Imports POSMySQL.POSControl

Public Class login
    Inherits System.Web.UI.Page
    Protected WithEvents txtStaffID As TextBox
    Protected WithEvents ddlLang As DropDownList
    Protected WithEvents btnLogin As Button
    Protected WithEvents lbMessage As Label

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim db As New CDBUtil
        Dim staffID As String = txtStaffID.Text.Trim()
        Using cnn As MySqlConnection = db.EstablishConnection()
            Dim staff As DataTable = db.List("SELECT StaffRoleID FROM staffs WHERE StaffID=@p0", cnn, If(IsNumeric(staffID), staffID, "-1"))
            If staff.Rows.Count = 0 Then
                lbMessage.Text = "Unknown staff ID"
                Return
            End If
            Dim staffRoleID As Integer = CInt(staff.Rows(0)("StaffRoleID"))
            Dim inventories As New List(Of Shop_Data)
            Dim message As String = ""
            If Not Shops.InventoryDefault(db, cnn, staffRoleID, inventories, message) Then
                lbMessage.Text = message
                Return
            End If
            FormsAuthentication.SetAuthCookie(staffID, False)
            Response.Redirect("Inventory/AddReduceMonthlyStockAndCost_New.aspx?LangID=" & ddlLang.SelectedValue & "&StaffID=" & staffID &
                              "&StaffRoleID=" & staffRoleID & "&InvenID=" & inventories(0).ProductLevelID, False)
        End Using
    End Sub
End Class
