'A stand-in for the report viewer: the request order document's header and lines, read from the database, as a plain page.
Imports POSMySQL

Partial Public Class Inventory_Report_CRReportTransferDocument
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the whole page body: either the finished header and table, or only the not-found
    ''' message.
    ''' </summary>
    Protected WithEvents Report As Literal

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated = False Then
            Response.Redirect("../../logout.aspx")
        End If
        ' Starts with the default quantity format "#,##0.00", which FormatParam replaces when the
        ' property table holds a MaterialQtyFormat row.
        Dim formatObject As New POSControl.FormatClass
        Dim sb As New System.Text.StringBuilder
        Using objCnn As MySqlConnection = New POSControl.CDBUtil().EstablishConnection
            ' Language id 1 is passed, but FormatParam reads only the quantity format and does not
            ' use the language.
            Call New POSControl.UtilityFunction().FormatParam(formatObject, 1, objCnn)
            ' The header must match both DocumentID and DocumentShopID. The destination shop comes
            ' from a LEFT JOIN, so a document with no ToShopID still shows, with "-" as its To
            ' value.
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT t.DocumentTypeName, d.DocumentNumber, d.DocumentDate, f.ShopName, COALESCE(s.ShopName, '-') FROM document d JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID " &
                    "JOIN shop f ON f.ShopID = d.ShopID LEFT JOIN shop s ON s.ShopID = d.ToShopID WHERE d.DocumentID = @p0 AND d.ShopID = @p1", Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID")).ExecuteReader()
                ' Returning here skips the lines query, so the page shows the message alone.
                If Not rd.Read() Then
                    Report.Text = "Document not found."
                    Return
                End If
                ' This reader is closed at End Using before the lines query runs, because a
                ' MySqlConnection can have only one open reader at a time.
                sb.Append("<h2>" & rd.GetString(0) & " " & rd.GetString(1) & "</h2><p>Date: " & rd.GetDateTime(2).ToString("yyyy-MM-dd") & "<br />From: " & rd.GetString(3) & "<br />To: " & rd.GetString(4) & "</p>")
            End Using
            sb.Append("<table><tr><th>Code</th><th>Name</th><th>Amount</th><th>Unit</th></tr>")
            ' The lines are selected by DocumentID alone and sorted by material code.
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT m.MaterialCode, m.MaterialName, d.Amount, u.UnitName FROM docdetail d JOIN material m ON m.MaterialID = d.MaterialID JOIN unit u ON u.UnitID = d.UnitID WHERE d.DocumentID = @p0 ORDER BY m.MaterialCode",
                    Request.QueryString("DocumentID")).ExecuteReader()
                While rd.Read()
                    ' Amounts use the en-US culture, so the separators do not depend on the
                    ' server's culture. For example, 1234.5 with the default format gives
                    ' "1,234.50".
                    sb.Append("<tr><td>" & rd.GetString(0) & "</td><td>" & rd.GetString(1) & "</td><td>" & rd.GetDecimal(2).ToString(formatObject.MaterialQtyFormat, Globalization.CultureInfo.GetCultureInfo("en-US")) & "</td><td>" & rd.GetString(3) & "</td></tr>")
                End While
            End Using
        End Using
        ' The closing tag is added after the loop, so a document with no lines shows only the
        ' heading row.
        Report.Text = sb.Append("</table>").ToString()
    End Sub
End Class
