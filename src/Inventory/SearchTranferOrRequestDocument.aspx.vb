Imports ClsWebInventory
Imports POSMySQL

Partial Public Class Inventory_SearchTranferOrRequestDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the table of documents built in Page_Load.
    ''' </summary>
    Protected WithEvents DocumentList As Literal

    'Lists the stock count documents that the staff's inventory may see; choosing one opens it on the form that RequestFormID names, in the window that opened this one.
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only LangID, StaffID and StaffRoleID are tested here. Any of them that is not numeric
        ' sends the user to the logout page.
        If User.Identity.IsAuthenticated = False Or IsNumeric(Request.QueryString("LangID")) = False Or IsNumeric(Request.QueryString("StaffID")) = False Or IsNumeric(Request.QueryString("StaffRoleID")) = False Then
            Response.Redirect("../logout.aspx")
        End If
        Dim objDB As New POSControl.CDBUtil
        Dim langID As Integer = CInt(Request.QueryString("LangID"))
        ' Begins with "&" because it is appended after the form's own query values. It carries the
        ' caller's language, staff, role, inventory and headHQOrBranch on to the opened form.
        Dim pms_url As String = "&LangID=" & langID & "&StaffID=" & Request.QueryString("StaffID") & "&StaffRoleID=" & Request.QueryString("StaffRoleID") & "&InvenID=" & Request.QueryString("InvenID") & "&headHQOrBranch=" & Request.QueryString("headHQOrBranch")
        ' Status texts are looked up by value for each row, because DocumentStatus is stored as 0,
        ' 1 or 2.
        Dim statusList As List(Of ListItem_Data) = Documents.Status(langID)
        Dim sb As New System.Text.StringBuilder("<table><tr><th>Number</th><th>Date</th><th>Status</th><th>Inventory</th></tr>")
        Using objCnn As MySqlConnection = objDB.EstablishConnection
            ' Inventory 1 sees every shop; any other InvenID sees only its own shop, or none if
            ' that shop does not exist.
            Dim xInv As List(Of Shop_Data) = Shops.GetInventoryView(objDB, objCnn, CInt(Request.QueryString("InvenID")), CInt(Request.QueryString("StaffRoleID")))
            ' Needs at least one stock count request setting row. The first row, which has the
            ' lowest StockRequestID, decides which document type is listed.
            Dim stockDocumentTypeID As Integer = Documents.GetDocumentStockCountRequestSetting(objDB, objCnn)(0).StockDocumentTypeID
            ' Newest date first; documents on the same date are ordered by highest DocumentID
            ' first.
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT DocumentID, ShopID, RequestDocumentID, DocumentNumber, DocumentDate, DocumentStatus FROM document WHERE DocumentTypeID = @p0 ORDER BY DocumentDate DESC, DocumentID DESC", stockDocumentTypeID).ExecuteReader()
                While rd.Read()
                    Dim shopID As Integer = rd.GetInt32(1)
                    ' Visibility is checked in code rather than in SQL. Every document of the type
                    ' is read, and rows whose shop is not in xInv are skipped.
                    Dim inv As Shop_Data = xInv.Find(Function(x) x.ProductLevelID = shopID)
                    If inv Is Nothing Then Continue While
                    ' Column 2 is the linked request order document, and the stock count shop is
                    ' reused as its shop. For example, with RequestFormID "X", document 12 of shop
                    ' 3 linked to request 11 gives
                    ' "X.aspx?Action=3&ModeEdit=1&DocumentID=12&DocumentShopID=3&oldRequestDocId=11&oldRequestShopId=3&LangID=...".
                    Dim url As String = Request.QueryString("RequestFormID") & ".aspx?Action=3&ModeEdit=1&DocumentID=" & rd.GetInt32(0) & "&DocumentShopID=" & shopID & "&oldRequestDocId=" & rd.GetInt32(2) & "&oldRequestShopId=" & shopID & pms_url
                    Dim status As Integer = rd.GetInt32(5)
                    ' When this page was opened from another window, the click sends that window
                    ' to the form and closes this one; returning false stops the link's own
                    ' navigation. With no opener, the link opens in this window.
                    sb.Append("<tr><td><a href=""" & Server.HtmlEncode(url) & """ onclick=""if (window.opener) { window.opener.location.href = this.href; window.close(); return false; }"">" & rd.GetString(3) & "</a></td>")
                    ' The Inventory column shows the name of the shop matched in xInv.
                    sb.Append("<td>" & rd.GetDateTime(4).ToString("yyyy-MM-dd") & "</td><td>" & statusList.Find(Function(x) x.Value = status).Text & "</td><td>" & inv.ProductLevelName & "</td></tr>")
                End While
            End Using
        End Using
        ' The closing tag is appended after the loop, so with no visible documents only the
        ' heading row is shown.
        DocumentList.Text = sb.Append("</table>").ToString()
    End Sub
End Class
