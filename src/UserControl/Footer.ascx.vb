Partial Public Class UserControl_Footer
    Inherits System.Web.UI.UserControl
End Class
