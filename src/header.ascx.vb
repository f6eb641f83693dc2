''' <summary>
''' Code-behind for a user control that adds nothing to UserControl.
''' </summary>
Public Class header
    Inherits System.Web.UI.UserControl
End Class
