Partial Public Class UserControl_Menu
    Inherits System.Web.UI.UserControl
End Class
