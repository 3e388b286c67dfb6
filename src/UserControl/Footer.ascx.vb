''' <summary>
''' Footer user control code-behind; it adds no members.
''' </summary>
Public Class UserControl_Footer
    Inherits System.Web.UI.UserControl
End Class
