''' <summary>
''' Menu user control code-behind; it adds no members.
''' </summary>
Public Class UserControl_Menu
    Inherits System.Web.UI.UserControl
End Class
