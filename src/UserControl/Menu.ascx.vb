Partial Public Class UserControl_Menu
    Inherits System.Web.UI.UserControl

    Protected WithEvents lnkCountStock As HyperLink
    Protected WithEvents lnkLogout As HyperLink

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Starts with "?" because these are the first query values. headHQOrBranch is not passed
        ' on.
        Dim pms_url As String = "?LangID=" & Request.QueryString("LangID") & "&StaffID=" & Request.QueryString("StaffID") & "&StaffRoleID=" & Request.QueryString("StaffRoleID") & "&InvenID=" & Request.QueryString("InvenID")
        ' The "~" is resolved by the HyperLink to the application root.
        lnkCountStock.NavigateUrl = "~/Inventory/CountStockAndRequestOrder.aspx" & pms_url
        lnkLogout.NavigateUrl = "~/logout.aspx" & pms_url
    End Sub
End Class
