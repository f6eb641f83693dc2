' Stands in for the voters' real sign-in: it checks no password and only keeps the voter id.
Public Class login

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("user_id") <> "" Then
            Session("user_id") = Request.Form("user_id")
            Response.Redirect("users_vote.aspx")
        End If
    End Sub
End Class
