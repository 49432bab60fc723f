'A stand-in for the program's own sign-in: the staff IDs and passwords are the credentials in web.config.
Partial Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtUser As TextBox
    Protected WithEvents txtPassword As TextBox
    Protected WithEvents btnLogin As Button
    Protected WithEvents msgLogin As Label

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim sfData As New POSMySQL.Staff_Data
        ' The message stays on the page only when no redirect happens, since Response.Redirect
        ' ends the request; the staff lookup is also handed it.
        Dim eStr As String = "Wrong staff ID or password."
        If FormsAuthentication.Authenticate(txtUser.Text, txtPassword.Text) Then
            Dim objDB As New POSControl.CDBUtil
            Using objCnn As MySqlConnection = objDB.EstablishConnection
                ' The typed staff ID is also the staff record key; sfData supplies the role and
                ' shop for the redirect once this lookup returns True.
                If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, CInt(txtUser.Text), sfData, eStr) Then
                    FormsAuthentication.SetAuthCookie(txtUser.Text, False)
                    ' The sign-in cookie is not persistent; the default page gets staff, role and
                    ' shop in its query string, with language 1.
                    Response.Redirect("default.aspx?LangID=1&StaffID=" & txtUser.Text & "&StaffRoleID=" & sfData.StaffRoleID & "&InvenID=" & sfData.ShopID)
                End If
            End Using
        End If
        msgLogin.Text = eStr
    End Sub
End Class
