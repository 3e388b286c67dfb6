' Purpose  : ออกจากระบบ แล้วไปหน้าเข้าสู่ระบบ
Public Class logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Signing out first means the redirected request no longer carries the sign-in ticket.
        FormsAuthentication.SignOut()
        Response.Redirect(FormsAuthentication.LoginUrl)
    End Sub
End Class
