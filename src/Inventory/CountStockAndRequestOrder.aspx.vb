Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports POSInventoryPOROModule
Imports ClsWebInventory
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports pRoMiSeLanguage

Partial Public Class Inventory_CountStockAndRequestOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Database helper and MySQL connection shared by every lookup on the page. Page_Load opens the
    ''' connection through EstablishConnection and Page_Unload closes it, so any method that calls
    ''' Shops, Staffs, Documents or objInv depends on Page_Load having run first in the same
    ''' request.
    ''' </summary>
    Dim objDB As New POSControl.CDBUtil
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As New POSControl.UtilityFunction
    ''' <summary>
    ''' FormatParam in Page_Load fills this object for the current langID. ShowReport uses its
    ''' MaterialQtyFormat for every quantity shown in the detail table and for the values placed in
    ''' the editable inputs.
    ''' </summary>
    Dim formatObject As New POSControl.FormatClass
    ''' <summary>
    ''' Holds the stock count document and its linked request document for this request only.
    ''' Page_Load creates a new instance on every request. LoadNewDocument, CreateNewDocument or
    ''' CheckDocument fill it, and ShowReport reads it. Nothing in it survives a postback, so each
    ''' handler reloads it from the hidden fields or the query string before acting on it.
    ''' </summary>
    Dim docData As StockCountAndRequestDocument_Data
    ''' <summary>
    ''' Built in Page_Load once staffID, InvId and langID have their final values. Every create,
    ''' load, save, approve, cancel and import call goes through this object. DisableButton also
    ''' reads its StaffCan flags to decide which buttons the staff member may use.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' A fixed en-US culture used whenever amounts are formatted. Displayed and posted quantities
    ''' therefore always use a dot as the decimal separator, whatever langID is.
    ''' </summary>
    Dim InvC As CultureInfo
    ''' <summary>
    ''' Taken from the InvenID query parameter. The value 1 is treated as head office throughout the
    ''' page, and ShopInfo passes this value to GetInventoryView.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    ''' <summary>
    ''' The defaults of langID, staffID and staffRoleID are replaced in Page_Load. If the matching
    ''' query parameter fails its check, the request is redirected to logout instead.
    ''' </summary>
    Dim langID As Integer = 1
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    ''' <summary>
    ''' Reused by each SetLanguage call. Each ListLangInfo call replaces the list with one text
    ''' group, which is then read by fixed index.
    ''' </summary>
    Dim ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' Query-string tail carrying the validated identity values plus InvenID and headHQOrBranch. It
    ''' is appended to every redirect and popup URL so that the next request passes the same checks
    ''' in Page_Load.
    ''' </summary>
    Dim pms_url As String = ""
    ''' <summary>
    ''' The msg texts below are loaded from language group 5 in SetLanguage. DisableButton places
    ''' them into JavaScript confirm dialogs on the action buttons. If SetLanguage fails, they stay
    ''' empty and the dialogs show no text.
    ''' </summary>
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim msgCheckHQ As String = ""
    Dim msgUploadCount As String = ""
    Dim msgUploadRequest As String = ""
    Dim msgSaveInfo As String = ""
    ''' <summary>
    ''' DocumentTypeID, DocumentRequestTypeID and StockRequestID are replaced in Page_Load by the
    ''' first row of the stock count request settings. This happens before any document call uses
    ''' them.
    ''' </summary>
    Dim DocumentTypeID As Integer = 24
    Dim DocumentRequestTypeID As Integer = 17
    Dim StockRequestID As Integer = 1
    ''' <summary>
    ''' Set to 0 when InvenID is 1 and to 1 otherwise, then passed on through pms_url.
    ''' </summary>
    Dim headHQOrBranch As Integer = 0 '0 HQ 1 Branch
    ''' <summary>
    ''' Every action handler runs its body only while this flag is True.
    ''' </summary>
    Dim checkConHQ As Boolean = True
    ''' <summary>
    ''' Loaded from Shops.GetPropertyValue. HasTemplateFeature decides whether the template button
    ''' is shown. PrintDefaultCystalOrPrintOtherCystal chooses which report page btnPrint opens.
    ''' </summary>
    Dim ReceiveSetting As New PropertyValue_Data

    ''' <summary>
    ''' Runs on every request, including postbacks, before the button handlers fire. It checks the
    ''' identity parameters against the signed-in user, opens the connection, loads the settings and
    ''' texts, and builds objInv. Only on a first GET does it fill the dropdowns and load a document
    ''' according to Action. Postback handlers instead reload the document themselves from the
    ''' stored ids.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Requests that are not authenticated skip all of this and go straight to logout.
        If User.Identity.IsAuthenticated = True Then
            objCnn = objDB.EstablishConnection
            If Not (Request.QueryString("LangID") Is Nothing) And IsNumeric(Request.QueryString("LangID")) = True Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                ' Response.Redirect with a single argument ends the response, so none of the code
                ' after a failed check runs for that request.
                Response.Redirect("../logout.aspx")
            End If
            ' StaffID must be numeric and must equal the authenticated user's name converted with
            ' CInt. The identity name is therefore expected to be the numeric staff id.
            If Not (Request.QueryString("StaffID") Is Nothing) And IsNumeric(Request.QueryString("StaffID")) = True AndAlso CInt(Request.QueryString("StaffID")) = CInt(User.Identity.Name) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            Dim sfData As New Staff_Data
            ' StaffRoleID is accepted only when Staffs.StaffInfo finds the staff member and the
            ' role stored for that staff member equals the posted value. A role taken from the URL
            ' alone is never used.
            If Not (Request.QueryString("StaffRoleID") Is Nothing) And IsNumeric(Request.QueryString("StaffRoleID")) = True AndAlso Staffs.StaffInfo(objDB, objCnn, staffID, sfData, "") AndAlso sfData.StaffRoleID = CInt(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))

            Else
                Response.Redirect("../logout.aspx")
            End If

            ' Only the already validated langID, staffID and staffRoleID go into this tail.
            ' InvenID is copied from the query string as it arrived.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID")
            Dim errStr As String = ""
            msgResponse.Text = ""
            Dim xInv As New List(Of Shop_Data)


            Shops.InventoryDefault(objDB, objCnn, staffRoleID, xInv, errStr)
            ' The query string is compared with the number 1. Only that value marks head office
            ' (headHQOrBranch 0), and any other value marks a branch (1).
            If Request.QueryString("InvenID") = 1 Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If
            InvId = CInt(Request.QueryString("InvenID"))
            ReceiveSetting = Shops.GetPropertyValue(objDB, objCnn)

            ' When the template feature is off, the template button is only hidden through CSS
            ' display none.
            If ReceiveSetting.HasTemplateFeature = 0 Then
                btnCreateDocumentfromTemplate.Style.Add("display", "none")
            End If
            pms_url = pms_url & "&headHQOrBranch=" & headHQOrBranch
            Dim StockCountRequestTypeIDData As List(Of DocumentStockCountRequestSetting_Data)
            ' Only the first settings row is read. An empty list would make the index access throw
            ' here, before any document is loaded.
            StockCountRequestTypeIDData = Documents.GetDocumentStockCountRequestSetting(objDB, objCnn)
            DocumentTypeID = StockCountRequestTypeIDData(0).StockDocumentTypeID
            DocumentRequestTypeID = StockCountRequestTypeIDData(0).RequestDocumentTypeID
            StockRequestID = StockCountRequestTypeIDData(0).StockRequestID
            ' SetLanguage must run before DisableButton, because the confirm texts that
            ' DisableButton embeds come from it.
            Call SetLanguage()
            Call xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            InvC = New System.Globalization.CultureInfo("en-US")
            docData = New StockCountAndRequestDocument_Data
            ' From here on, objInv is bound to the staff member, the inventory and the language
            ' for the rest of the request.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            ' On postbacks the dropdowns keep their state through view state. The document is
            ' loaded by the handler that fired, so this block runs only on the first GET.
            If Page.IsPostBack = False Then

                ' The document date lists get every entry with today selected. The due date lists
                ' get every entry with -1 selected, meaning no due date. This relies on the date
                ' lists offering a -1 entry.
                Call ShowYear(0)
                RdoDocs_DdlYear.SelectedValue = Now.Year
                Call ShowDueYear()
                RdoDues_DdlYear.SelectedValue = -1
                Call ShowMonth(0)
                RdoDocs_DdlMonth.SelectedValue = Now.Month
                Call ShowDueMonth()
                RdoDues_DdlMonth.SelectedValue = -1
                Call ShowDay(0)
                RdoDocs_DdlDay.SelectedValue = Now.Day
                Call ShowDueDay()
                RdoDues_DdlDay.SelectedValue = -1
                ' Head office (InvId 1) passes 0, and a branch passes its own id. In both cases
                ' ShopInfo builds the list from GetInventoryView for InvId.
                If InvId = 1 Then
                    Call ShopInfo(0)
                Else
                    Call ShopInfo(InvId)
                End If
                ' The destination list depends on the source inventory, so it is built only after
                ' ddlInv has been filled. It uses whatever ddlInv selects first.
                Call ToShopInfo(1, CInt(ddlInv.SelectedValue))

                ' Action selects how the page was reached. 1 follows document creation, 2 follows
                ' a save, approve or import, 3 is an edit link that needs ModeEdit, and 4 is a
                ' view-only display. Every branch falls back to the staff member's working
                ' document through CheckDocument when loading fails.
                If Not Request.QueryString("Action") Is Nothing Then
                    If IsNumeric(Request.QueryString("Action")) = True Then
                        Dim foundDoc As Boolean = False
                        If Request.QueryString("Action") = 1 Then
                            ' After creation, a positive DocumentID loads that exact document
                            ' pair. A zero or negative DocumentID falls back to the working
                            ' document search without trying a load.
                            If Request.QueryString("DocumentID") > 0 Then
                                ' The arguments are: stock count document id and shop, zeros for
                                ' the old stock count pair, then the request document id and shop.
                                ' The request pair travels under the oldRequestDocId and
                                ' oldRequestShopId names that btnCreateDocument and the save
                                ' handlers put into the URL.
                                If LoadNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), 0, 0, CInt(Request.QueryString("oldRequestDocId")), CInt(Request.QueryString("oldRequestShopId")), errStr) = True Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initial)
                                Else
                                    ' For Action 1 a failed load is not reported to the user. The
                                    ' page simply shows whatever working document the search
                                    ' finds.
                                    Call CheckDocument(staffID, errStr, foundDoc, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initial)
                                End If
                            Else
                                Call CheckDocument(staffID, errStr, foundDoc, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initial)
                            End If
                        ElseIf Request.QueryString("Action") = 2 Then

                            If LoadNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), 0, 0, CInt(Request.QueryString("oldRequestDocId")), CInt(Request.QueryString("oldRequestShopId")), errStr) = True Then
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initial)
                            Else
                                ' For Actions 2, 3 and 4 the load failure text is shown above the
                                ' fallback document.
                                msgResponse.Text = errStr
                                Call CheckDocument(staffID, errStr, foundDoc, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initial)
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then
                            ' Without ModeEdit, Action 3 loads nothing. It also leaves the buttons
                            ' and the table as declared in the markup.
                            If Not Request.QueryString("ModeEdit") Is Nothing Then
                                If LoadNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), 0, 0, CInt(Request.QueryString("oldRequestDocId")), CInt(Request.QueryString("oldRequestShopId")), errStr) = True Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initial)
                                Else
                                    msgResponse.Text = errStr
                                    Call CheckDocument(staffID, errStr, foundDoc, docData)
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initial)
                                End If

                            End If

                        ElseIf Request.QueryString("Action") = 4 Then
                            If LoadNewDocument(CInt(Request.QueryString("DocumentID")), CInt(Request.QueryString("DocumentShopID")), 0, 0, CInt(Request.QueryString("oldRequestDocId")), CInt(Request.QueryString("oldRequestShopId")), errStr) = True Then
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initial)
                                ' In view-only mode the header block and the button bar are
                                ' hidden, leaving only the document details.
                                xHeader.Style.Add("display", "none")
                                xButton.Style.Add("display", "none")
                            Else
                                msgResponse.Text = errStr
                                Call CheckDocument(staffID, errStr, foundDoc, docData)
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initial)
                            End If
                        End If
                    End If
                Else
                    Dim foundDoc As Boolean = False
                    ' With no Action, the ids come from the newly created docData. If that load
                    ' fails, the staff member's working document is searched instead and no
                    ' message is shown.
                    If LoadNewDocument(docData.StockCountDocumentData.DocumentID, docData.StockCountDocumentData.DocumentShopID, 0, 0, 0, 0, errStr) = True Then
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initial)
                    Else
                        msgResponse.Text = ""
                        Call CheckDocument(staffID, errStr, foundDoc, docData)
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initial)
                    End If
                End If


            End If

        Else
            Response.Redirect("../logout.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Reads texts for screen 10017 from Resources\Language02.xml in four groups and assigns each
    ''' list entry by fixed position. Any exception, such as a missing file or a group with fewer
    ''' entries than expected, is swallowed. Controls assigned before the failure keep their new
    ''' text, the rest keep their markup text, and the message fields stay empty.
    ''' </summary>
    Sub SetLanguage()

        Try
            Dim LngTextId As Integer = 0
            Dim LngFileName As String = "Language02.xml"
            Dim LngFile As String = Request.PhysicalApplicationPath
            LngFile = LngFile & "\Resources\"
            LngFile = LngFile & LngFileName
            ' Group 1 holds the button captions. Positions 6 to 8 are not read here, so caption 9
            ' goes to btnReload and caption 10 to the template button.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 1, -1, langID, LngFile)
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnAppove.InnerText = ListLangData(3).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnPrint.InnerText = ListLangData(5).Lang
            btnReload.InnerText = ListLangData(9).Lang
            btnCreateDocumentfromTemplate.InnerText = ListLangData(10).Lang


            ' Group 2 holds the field labels. Position 9 is used as the text of both import error
            ' messages.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 2, -1, langID, LngFile)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            lt.Text = ListLangData(8).Lang
            msErrorStockCount.Text = ListLangData(9).Lang
            msErrorRequestOrder.Text = ListLangData(9).Lang
            ' Group 3 holds the seven column headers of the detail table.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 3, -1, langID, LngFile)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang
            lh5.Text = ListLangData(4).Lang
            lh6.Text = ListLangData(5).Lang
            lh7.Text = ListLangData(6).Lang

            ' Group 5 holds the confirmation and information messages that DisableButton later
            ' turns into confirm dialogs.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 5, -1, langID, LngFile)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckHQ = ListLangData(4).Lang
            msgUploadCount = ListLangData(5).Lang
            msgUploadRequest = ListLangData(6).Lang
            msgSaveInfo = ListLangData(7).Lang


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Renders docData into the page in four steps. It sets the status label, adjusts the inventory
    ''' and date dropdowns to the document, copies the header fields, and builds the detail rows and
    ''' footer as HTML strings for the tr1 and ft literals.
    ''' </summary>
    Sub ShowReport(ByVal objDocData As StockCountAndRequestDocument_Data, ByVal actionBy As FocusControl)
        Dim display As String = ""

        ' Status -1 is a document that has not been created yet and shows a dash. Any other status
        ' is looked up in Documents.Status for the current language. If no entry matches, the
        ' label keeps its previous text.
        If objDocData.StockCountDocumentData.DocumentStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim ListH As List(Of ListItem_Data) = ClsWebInventory.Documents.Status(langID)
            If ListH.Count > 0 Then
                For c As Integer = 0 To ListH.Count - 1
                    If ListH(c).Value = objDocData.StockCountDocumentData.DocumentStatus Then
                        lbDocumentStatus.Text = ListH(c).Text
                        Exit For
                    End If
                Next
            End If

        End If
        ' Statuses above 0 (saved and later) reduce each document date list to the single entry of
        ' the document's own date. This locks the date to the stored value. ShopInfo also rebuilds
        ' the inventory list before the document's shop is selected in it.
        If objDocData.StockCountDocumentData.DocumentStatus > 0 Then
            Call ShopInfo(objDocData.StockCountDocumentData.DocumentShopID)
            Call ShowYear(objDocData.StockCountDocumentData.DocumentDate.Year)
            Call ShowMonth(objDocData.StockCountDocumentData.DocumentDate.Month)
            Call ShowDay(objDocData.StockCountDocumentData.DocumentDate.Day)

            ' Assigning SelectedValue requires that the document's shop id exists in ddlInv. The
            ' destination list is then rebuilt from that shop.
            ddlInv.SelectedValue = objDocData.StockCountDocumentData.DocumentShopID
            Call ToShopInfo(1, objDocData.StockCountDocumentData.DocumentShopID)
        Else
            ' For new and cancelled documents the full date lists are kept. Only the source
            ' inventory is moved to the document's shop, and the destination list is rebuilt from
            ' it.
            If InvId = 1 Then
                ddlInv.SelectedValue = objDocData.StockCountDocumentData.DocumentShopID
                Call ToShopInfo(1, objDocData.StockCountDocumentData.DocumentShopID)
            Else
                ddlInv.SelectedValue = objDocData.StockCountDocumentData.DocumentShopID
                Call ToShopInfo(1, objDocData.StockCountDocumentData.DocumentShopID)
            End If
        End If

        lbDocumentName.Text = objDocData.StockCountDocumentData.DocumentTypeName
        lbDocumentNumber.Text = objDocData.StockCountDocumentData.DocumentNumber
        ' Comparing a Date with Nothing tests for the default Date value. An unset document date
        ' therefore shows today instead.
        If objDocData.StockCountDocumentData.DocumentDate = Nothing Then
            RdoDocs_DdlDay.SelectedValue = Now.Day
            RdoDocs_DdlMonth.SelectedValue = Now.Month
            RdoDocs_DdlYear.SelectedValue = Now.Year
        Else
            RdoDocs_DdlDay.SelectedValue = objDocData.StockCountDocumentData.DocumentDate.Day
            RdoDocs_DdlMonth.SelectedValue = objDocData.StockCountDocumentData.DocumentDate.Month
            RdoDocs_DdlYear.SelectedValue = objDocData.StockCountDocumentData.DocumentDate.Year
        End If
        txtInvoice.Text = objDocData.StockCountDocumentData.InvoiceRef
        txtNote.Text = objDocData.StockCountDocumentData.DocumentNote
        ' An unset due date selects the -1 entries, which btnSave later reads back as no due date.
        If objDocData.StockCountDocumentData.DueDate = Nothing Then
            RdoDues_DdlDay.SelectedValue = -1
            RdoDues_DdlMonth.SelectedValue = -1
            RdoDues_DdlYear.SelectedValue = -1
        Else
            RdoDues_DdlDay.SelectedValue = objDocData.StockCountDocumentData.DueDate.Day
            RdoDues_DdlMonth.SelectedValue = objDocData.StockCountDocumentData.DueDate.Month
            RdoDues_DdlYear.SelectedValue = objDocData.StockCountDocumentData.DueDate.Year
        End If


        ' xDetail collects the table rows, alternating the row1 and row0 classes through cIndex.
        ' xFooter collects the hidden row count and the audit line.
        Dim xDetail As New System.Text.StringBuilder()
        Dim xFooter As New System.Text.StringBuilder()
        Dim cIndex As Integer = 0
        ' Row j reads position j of the stock count details, the min and max lists and the request
        ' details. These lists must therefore be aligned and of at least the same length. If one
        ' is shorter, the exception is caught, its message is shown, and the rows built so far are
        ' still rendered.
        If objDocData.StockCountDocumentData.DocDetailList.Count > 0 Then
            Try
                For j As Integer = 0 To objDocData.StockCountDocumentData.DocDetailList.Count - 1
                    If cIndex = 0 Then
                        xDetail.Append("<tr class=""row1""" & display & ">")
                        cIndex = 1
                    Else
                        xDetail.Append("<tr class=""row0""" & display & ">")
                        cIndex = 0
                    End If
                    xDetail.Append("<td style=""text-align:center;"">" & (j + 1) & "</td>")
                    xDetail.Append("<td style=""text-align:left;"">" & objDocData.StockCountDocumentData.DocDetailList(j).MaterialCode & "</td>")
                    xDetail.Append(" <td style=""text-align:left;"">" & objDocData.StockCountDocumentData.DocDetailList(j).MaterialName & "</td>")
                    xDetail.Append(" <td style=""text-align:left;"">" & objDocData.MaterialMinAmountList(j).DisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                    xDetail.Append(" <td style=""text-align:left;"">" & objDocData.MaterialMaxAmountList(j).DisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                    ' Only a saved document (status 1) gets input boxes. Every other status shows
                    ' the count and request amounts as plain text.
                    If objDocData.StockCountDocumentData.DocumentStatus <> 1 Then
                        xDetail.Append(" <td style=""text-align:left;"">" & objDocData.StockCountDocumentData.DocDetailList(j).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                        xDetail.Append(" <td style=""text-align:left;"">" & objDocData.RequestDocumentData.DocDetailList(j).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & "</td>")
                    Else
                        ' Each saved row posts txt_1_j (the counted amount) together with hidden
                        ' material id, unit id, min amount and max amount fields that share the
                        ' same index. btnSaveStockCount reads them back by that index. The max
                        ' value is written with MaterialQtyFormat in en-US form, and the min value
                        ' is written as the raw amount.
                        xDetail.Append("<td style=""text-align:center;""><input class=""txtMV1"" name=""txt_1_" & j & """ type=""text"" id=""txt_1_" & j & """ value=""" & objDocData.StockCountDocumentData.DocDetailList(j).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """  style=""width:100%;"" ><input name=""hdf_m1_" & j & """ type=""hidden"" id=""hdf_m1_" & j & """ value=""" & objDocData.StockCountDocumentData.DocDetailList(j).MaterialID & """><input name=""hdf_u1_" & j & """ type=""hidden"" id=""hdf_u1_" & j & """ value=""" & objDocData.StockCountDocumentData.DocDetailList(j).UnitID & """><input name=""hdf_mtn1_" & j & """ type=""hidden"" id=""hdf_mtn1_" & j & """ value=""" & objDocData.MaterialMinAmountList(j).DisplayAmount & """><input name=""hdf_mtm1_" & j & """ type=""hidden"" id=""hdf_mtm1_" & j & """ value=""" & objDocData.MaterialMaxAmountList(j).DisplayAmount.ToString(formatObject.MaterialQtyFormat, InvC) & """></td>")
                        ' The request column posts txt_2_j together with hidden material and unit
                        ' ids under the index j. btnSaveRequestOrder reads these back.
                        xDetail.Append("<td style=""text-align:center;""><input class=""txtMV2"" name=""txt_2_" & j & """ type=""text"" id=""txt_2_" & j & """ value=""" & objDocData.RequestDocumentData.DocDetailList(j).Amount.ToString(formatObject.MaterialQtyFormat, InvC) & """  style=""width:100%;"" ><input name=""hdf_m2_" & j & """ type=""hidden"" id=""hdf_m2_" & j & """ value=""" & objDocData.RequestDocumentData.DocDetailList(j).MaterialID & """><input name=""hdf_u2_" & j & """ type=""hidden"" id=""hdf_u2_" & j & """ value=""" & objDocData.RequestDocumentData.DocDetailList(j).UnitID & """></td>")
                    End If

                    xDetail.Append("<td style=""text-align:left;"">" & objDocData.StockCountDocumentData.DocDetailList(j).UnitName & "</td>")
                    xDetail.Append("</tr>")
                Next
            Catch ex As Exception
                msgResponse.Text = ex.Message
            End Try
        End If

        ' The row count is posted as hdfTotalRecord. Both save handlers loop from 0 to this count
        ' minus 1 over the indexed fields. It is written even when the document has no rows, in
        ' which case the loops do nothing.
        xFooter.Append("<input name=""hdfTotalRecord"" type=""hidden"" id=""hdfTotalRecord"" value=""" & objDocData.StockCountDocumentData.DocDetailList.Count & """>")
        xFooter.Append("<tfoot>")
        xFooter.Append("<tr style=""height:25px;"">")
        xFooter.Append("<td colspan=""8"">")
        xFooter.Append("<div class=""pagination"">")
        ' Each audit name is added only when its staff id is positive. Each name costs one
        ' StaffInfo database lookup.
        If objDocData.StockCountDocumentData.InsertStaffID > 0 Then
            xFooter.Append("<span style=""font-weight : bold;"">Created by: </span><span>" & StaffInfo(objDocData.StockCountDocumentData.InsertStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.StockCountDocumentData.UpdateStaffID > 0 Then
            xFooter.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" & StaffInfo(objDocData.StockCountDocumentData.UpdateStaffID) & "</span> &nbsp;&nbsp;")
        End If

        If objDocData.StockCountDocumentData.ApproveDocStaffID > 0 Then
            xFooter.Append("<span style=""font-weight : bold;"">Approve by: </span><span>" & StaffInfo(objDocData.StockCountDocumentData.ApproveDocStaffID) & "</span> &nbsp;&nbsp;")
        End If
        If objDocData.StockCountDocumentData.CancelStaffID > 0 Then
            xFooter.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" & StaffInfo(objDocData.StockCountDocumentData.CancelStaffID) & "</span> &nbsp;&nbsp;")
        End If

        xFooter.Append("</div>")
        xFooter.Append("</td>")
        xFooter.Append("</tr>")
        xFooter.Append("</tfoot>")

        ' The literals receive raw HTML. The table markup must therefore wrap them in tbody and
        ' table positions that match these row and tfoot fragments.
        tr1.Text = xDetail.ToString
        ft.Text = xFooter.ToString
    End Sub

    ''' <summary>
    ''' With selYear 0 the document year list gets every year that DropDownListDate.Year returns.
    ''' Any other value keeps only the entry whose value matches, so the user cannot pick another
    ''' year. For example, selYear 2021 leaves one entry if 2021 is offered and none otherwise.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoDocs_DdlYear.Items.Clear()
        Dim iYear As List(Of DropDownListDate_Data)
        iYear = Shops.DropDownListDate.Year(langID, 3)
        If iYear.Count > 0 Then
            Dim item As ListItem
            If selYear = 0 Then
                For c As Integer = 0 To iYear.Count - 1
                    item = New ListItem
                    item.Text = iYear(c).Text
                    item.Value = iYear(c).Value
                    RdoDocs_DdlYear.Items.Add(item)
                Next
            Else
                For c As Integer = 0 To iYear.Count - 1
                    If selYear = iYear(c).Value Then
                        item = New ListItem
                        item.Text = iYear(c).Text
                        item.Value = iYear(c).Value
                        RdoDocs_DdlYear.Items.Add(item)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The due year list is always the full list, so a due date stays changeable whatever the
    ''' document status is.
    ''' </summary>
    Sub ShowDueYear()
        RdoDues_DdlYear.Items.Clear()
        Dim iYear As List(Of DropDownListDate_Data)
        iYear = Shops.DropDownListDate.Year(langID, 3)
        If iYear.Count > 0 Then
            Dim item As ListItem
            For c As Integer = 0 To iYear.Count - 1
                item = New ListItem
                item.Text = iYear(c).Text
                item.Value = iYear(c).Value
                RdoDues_DdlYear.Items.Add(item)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Works like ShowYear for months: 0 lists all months, and any other value keeps only the
    ''' matching month.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        RdoDocs_DdlMonth.Items.Clear()
        Dim iMonth As List(Of DropDownListDate_Data)
        iMonth = Shops.DropDownListDate.Month(langID)
        If iMonth.Count > 0 Then
            Dim item As ListItem
            If selMonth = 0 Then
                For c As Integer = 0 To iMonth.Count - 1
                    item = New ListItem
                    item.Text = iMonth(c).Text
                    item.Value = iMonth(c).Value
                    RdoDocs_DdlMonth.Items.Add(item)
                Next
            Else
                For c As Integer = 0 To iMonth.Count - 1
                    If selMonth = iMonth(c).Value Then
                        item = New ListItem
                        item.Text = iMonth(c).Text
                        item.Value = iMonth(c).Value
                        RdoDocs_DdlMonth.Items.Add(item)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The due month list is always complete.
    ''' </summary>
    Sub ShowDueMonth()
        RdoDues_DdlMonth.Items.Clear()
        Dim iMonth As List(Of DropDownListDate_Data)
        iMonth = Shops.DropDownListDate.Month(langID)
        If iMonth.Count > 0 Then
            Dim item As ListItem
            For c As Integer = 0 To iMonth.Count - 1
                item = New ListItem
                item.Text = iMonth(c).Text
                item.Value = iMonth(c).Value
                RdoDues_DdlMonth.Items.Add(item)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Works like ShowYear for days: 0 lists all days, and any other value keeps only the matching
    ''' day.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        RdoDocs_DdlDay.Items.Clear()
        Dim iDay As List(Of DropDownListDate_Data)
        iDay = Shops.DropDownListDate.Day(langID)
        If iDay.Count > 0 Then
            Dim item As ListItem
            If selDay = 0 Then
                For c As Integer = 0 To iDay.Count - 1
                    item = New ListItem
                    item.Text = iDay(c).Text
                    item.Value = iDay(c).Value
                    RdoDocs_DdlDay.Items.Add(item)
                Next
            Else
                For c As Integer = 0 To iDay.Count - 1
                    If selDay = iDay(c).Value Then
                        item = New ListItem
                        item.Text = iDay(c).Text
                        item.Value = iDay(c).Value
                        RdoDocs_DdlDay.Items.Add(item)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The due day list is always complete.
    ''' </summary>
    Sub ShowDueDay()
        RdoDues_DdlDay.Items.Clear()
        Dim iDay As List(Of DropDownListDate_Data)
        iDay = Shops.DropDownListDate.Day(langID)
        If iDay.Count > 0 Then
            Dim item As ListItem
            For c As Integer = 0 To iDay.Count - 1
                item = New ListItem
                item.Text = iDay(c).Text
                item.Value = iDay(c).Value
                RdoDues_DdlDay.Items.Add(item)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ddlInv from GetInventoryView for InvId and the staff role. Each entry shows
    ''' ProductLevelName and carries ProductLevelID as its value.
    ''' </summary>
    Sub ShopInfo(ByVal selShop As Integer)
        Dim xInv As List(Of Shop_Data)
        xInv = Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
        ddlInv.Items.Clear()
        ' Right after Clear the count is zero, so the list is always rebuilt here. Items are
        ' inserted by position and then given their id as value.
        If ddlInv.Items.Count = 0 Then
            For j As Integer = 0 To xInv.Count - 1
                ddlInv.Items.Insert(j, xInv(j).ProductLevelName)
                ddlInv.Items(j).Value = xInv(j).ProductLevelID
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds ddlToInv with the inventories that GetToInventoryView allows as destinations from
    ''' fromInvID for the staff role. It is called whenever the source inventory changes.
    ''' </summary>
    Sub ToShopInfo(ByVal selShop As Integer, ByVal fromInvID As Integer)
        Dim xInv As List(Of Shop_Data)
        xInv = Shops.GetToInventoryView(objDB, objCnn, fromInvID, staffRoleID)
        ddlToInv.Items.Clear()
        If ddlToInv.Items.Count = 0 Then
            For j As Integer = 0 To xInv.Count - 1
                ddlToInv.Items.Insert(j, xInv(j).ProductLevelName)
                ddlToInv.Items(j).Value = xInv(j).ProductLevelID
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the confirm dialogs on every call, then enables, disables and hides controls by
    ''' document status. The statuses are 0 cancelled, -1 new, 1 saved, and 2, 3, 4 and 99 approved
    ''' or later. Any other status only gets the confirm dialogs. Create, approve and cancel also
    ''' depend on the staff permissions held by objInv.
    ''' </summary>
    Sub DisableButton(ByVal docData As StockCountAndRequestDocument_Data)
        ' Each message is placed inside a single-quoted JavaScript string. Returning false from
        ' confirm stops the server click.
        btnSave.Attributes("onclick") = "if (! confirm('" & msgSave & "')) return false;"
        btnAppove.Attributes("onclick") = "if (! confirm('" & msgApprove & "')) return false;"
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" & msgCancel & "')) return false;"

        btnSaveStockCount.Attributes("onclick") = "if (! confirm('" & msgSaveInfo & "')) return false;"
        btnSaveRequestOrder.Attributes("onclick") = "if (! confirm('" & msgSaveInfo & "')) return false;"

        btnLoadStockCount.Attributes("onclick") = "if (! confirm('" & msgUploadCount & "')) return false;"

        btnLoadRequestOrder.Attributes("onclick") = "if (! confirm('" & msgUploadRequest & "')) return false;"
        Select Case docData.StockCountDocumentData.DocumentStatus
            ' Cancelled: create, search, approve and print are disabled and hidden. The file
            ' uploads and both row save buttons are turned off, while Save and Cancel stay
            ' enabled.
            Case 0     'Cancel Document
                btnCreateDocument.Disabled = True
                btnSeachDocument.Disabled = True
                btnSave.Disabled = False
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = False
                btnPrint.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = True
                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")

                btnLoadStockCount.Disabled = True
                btnLoadRequestOrder.Disabled = True

                btnSaveRequestOrder.Enabled = False
                btnSaveStockCount.Enabled = False
                flRequestOrder.Enabled = False
                flStockCount.Enabled = False

            ' Not yet created: only Create (when the staff member may create purchase-order
            ' documents), Search and Template are usable. The header fields and dropdowns are
            ' locked, and Save, Approve, Cancel and Print are hidden.
            Case -1     'New Document
                If objInv.StaffCanPODocument = True Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = False


                btnLoadStockCount.Disabled = True
                btnLoadRequestOrder.Disabled = True

                ddlInv.Enabled = False
                ddlToInv.Enabled = False

                RdoDocs_DdlDay.Enabled = False
                RdoDocs_DdlMonth.Enabled = False
                RdoDocs_DdlYear.Enabled = False
                RdoDues_DdlDay.Enabled = False
                RdoDues_DdlMonth.Enabled = False
                RdoDues_DdlYear.Enabled = False
                txtInvoice.ReadOnly = True
                txtNote.ReadOnly = True

                btnSaveRequestOrder.Enabled = False
                btnSaveStockCount.Enabled = False
                flRequestOrder.Enabled = False
                flStockCount.Enabled = False

                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")
                btnPrint.Style.Add("display", "none")
            ' Saved: the only fully editable state. Approve and Cancel follow the staff
            ' permissions, uploads and both row save buttons are enabled, and Print stays hidden
            ' until approval.
            Case 1     'Save Document
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = False
                If objInv.StaffCanApproveDocument = True Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If

                If objInv.StaffCanCancelDocument = True Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                btnPrint.Disabled = True
                btnCreateDocumentfromTemplate.Disabled = False
                btnPrint.Style.Add("display", "none")
                btnLoadStockCount.Disabled = False
                btnLoadRequestOrder.Disabled = False
                btnSaveRequestOrder.Enabled = True
                btnSaveStockCount.Enabled = True
                flRequestOrder.Enabled = True
                flStockCount.Enabled = True
            ' Approved or later: editing, uploading and status changes are disabled and hidden,
            ' and only Create, Search and Print remain.
            Case 2, 3, 4, 99     'Approved Document
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = False
                btnCreateDocumentfromTemplate.Disabled = True
                btnLoadStockCount.Disabled = True
                btnLoadRequestOrder.Disabled = True
                btnSave.Style.Add("display", "none")
                btnAppove.Style.Add("display", "none")
                btnCancelDocment.Style.Add("display", "none")

                btnSaveRequestOrder.Enabled = False
                btnSaveStockCount.Enabled = False
                flRequestOrder.Enabled = False
                flStockCount.Enabled = False
        End Select
    End Sub
    ''' <summary>
    ''' Returns first and last name joined by two spaces, or an empty string when the lookup fails.
    ''' ShowReport then prints an empty name after the label.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim eStr As String = ""
        Dim sfData As Staff_Data
        Dim sName As String = ""
        If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, sfData, eStr) = True Then
            sName = sfData.StaffFirstName & "  " & sfData.StaffLastName
        Else
            sName = ""
        End If

        Return sName
    End Function
    ''' <summary>
    ''' Asks objInv to create a new stock count and request pair, passing StockRequestID and 1. On
    ''' success it stores the request ids in hdfDocumentID and hdfDocumentShopID and the stock count
    ''' ids in the hdfStockCount fields, which btnCreateDocument then puts into its redirect.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String) As Boolean
        If objInv.StockCountAndRequest_NewDocument(StockRequestID, 1, docData, resultText) = True Then
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Writes the header values and docData through objInv. The hidden fields are refreshed on both
    ''' outcomes so that a re-rendered page keeps the current ids.
    ''' </summary>
    Function SaveDocument(ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal DocumentDate As Date, ByVal note As String, ByVal invoiceNo As String, ByVal DueDate As Date, ByRef resultText As String) As Boolean
        If objInv.StockCountAndRequest_SaveDataIntoDB(docData, inventoryID, toInventoryID, DocumentDate, note, DueDate, invoiceNo, resultText) = True Then
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' The ByRef docData parameter hides the page field of the same name. Callers pass that field,
    ''' so both refer to the same document pair.
    ''' </summary>
    Function CancelDocument(ByRef docData As StockCountAndRequestDocument_Data, ByRef resultText As String) As Boolean

        If objInv.StockCountAndRequest_CancelDocument(staffID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return False
        End If
    End Function
    ''' <summary>
    ''' Approves with the given date. Unlike the other wrappers it leaves the hidden fields
    ''' untouched, so btnAppove redirects with the ids that LoadNewDocument stored just before.
    ''' </summary>
    Function ApproveDocument(ByRef docData As StockCountAndRequestDocument_Data, ByVal approveDate As Date, ByRef resultText As String) As Boolean
        If objInv.StockCountAndRequest_ApproveDocument(staffID, approveDate, docData, resultText) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Searches the working document of this staff member for DocumentTypeID. Only the stock count
    ''' part of docData is handed to the search. The hidden fields are then set from whatever
    ''' docData holds, whether or not a document was found.
    ''' </summary>
    Function CheckDocument(ByVal StaffID As Integer, ByRef resultText As String, ByRef foundDocument As Boolean, ByRef docData As StockCountAndRequestDocument_Data) As Boolean

        If objInv.SearchWorkingDocumentForThisStaff(StaffID, DocumentTypeID, foundDocument, docData.StockCountDocumentData, resultText) = True Then
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' The central loader. Because docData starts empty on every request, every handler calls this
    ''' first to rebuild the document pair from its ids. The hidden fields are refreshed on both
    ''' outcomes.
    ''' </summary>
    Function LoadNewDocument(ByVal stockCountDocID As Integer, ByVal stockCountShopId As Integer, ByVal oldStockCountDocId As Integer, ByVal oldStockCountShopId As Integer, ByVal oldRequestDocId As Integer, ByVal oldRequestShopID As Integer, ByRef resultText As String) As Boolean

        If objInv.StockCountAndRequest_LoadDocument(StockRequestID, stockCountDocID, stockCountShopId, oldStockCountDocId, oldStockCountShopId, oldRequestDocId, oldRequestShopID, docData, resultText) = True Then
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return True
        Else
            hdfDocumentID.Value = docData.RequestDocumentData.DocumentID
            hdfDocumentShopID.Value = docData.RequestDocumentData.DocumentShopID
            hdfStockCountDocId.Value = docData.StockCountDocumentData.DocumentID
            hdfStockCountShopId.Value = docData.StockCountDocumentData.DocumentShopID
            Return False
        End If
    End Function

    ''' <summary>
    ''' Closes the connection that Page_Load opened, after the page has been rendered or redirected.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
    ''' <summary>
    ''' On success, redirects with Action 1, the stock count ids as DocumentID and the request ids
    ''' as oldRequestDocId, so that Page_Load loads the new pair. On failure, shows the error over
    ''' the staff member's working document.
    ''' </summary>
    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocument.ServerClick
        Dim errorText As String = ""
        If CreateNewDocument(errorText) = True Then
            Response.Redirect("CountStockAndRequestOrder.aspx?Action=1&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
        Else
            msgResponse.Text = errorText
            Dim foundDoc As Boolean = False
            Call CheckDocument(staffID, errorText, foundDoc, docData)
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initial)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the document pair, builds the dates from the dropdowns and saves the header. On
    ''' success it redirects with Action 2 so that a page refresh does not repeat the save.
    ''' </summary>
    Protected Sub btnSave_ServerClick(sender As Object, e As EventArgs) Handles btnSave.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            ' An impossible combination such as day 31 in month 2 makes the Date constructor
            ' throw. This line is not inside a Try block.
            Dim DocumentDate As New Date(CInt(RdoDocs_DdlYear.SelectedValue), CInt(RdoDocs_DdlMonth.SelectedValue), CInt(RdoDocs_DdlDay.SelectedValue))
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0
            ' When the page came from a plain GET or Action 1, the ids are taken from the hidden
            ' fields. Otherwise they come from the query string, which every redirect to this page
            ' fills.
            If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                docID = CInt(hdfDocumentID.Value)
                shopID = CInt(hdfDocumentShopID.Value)
                stockCountDocId = CInt(hdfStockCountDocId.Value)
                stockCountShopId = CInt(hdfStockCountShopId.Value)
            Else
                If Not (Request.QueryString("DocumentID") Is Nothing) Then
                    stockCountDocId = CInt(Request.QueryString("DocumentID"))
                End If
                If Not Request.QueryString("DocumentShopID") Is Nothing Then
                    stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
                End If
                If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                    docID = CInt(Request.QueryString("oldRequestDocId"))
                End If
                If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                    shopID = CInt(Request.QueryString("oldRequestShopId"))
                End If
            End If

            If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then


                Dim dDueDate As Date
                ' A due date is built only when day, month and year are all chosen. Otherwise
                ' dDueDate keeps the default Date, which ShowReport reads back as no due date.
                If RdoDues_DdlDay.SelectedValue > -1 And RdoDues_DdlMonth.SelectedValue > -1 And RdoDues_DdlYear.SelectedValue > -1 Then
                    dDueDate = New Date(CInt(RdoDues_DdlYear.SelectedValue), CInt(RdoDues_DdlMonth.SelectedValue), CInt(RdoDues_DdlDay.SelectedValue))
                End If
                ' Single quotes and equals signs are removed from the note and the invoice text
                ' before saving. The selected inventory values are converted to the Integer
                ' parameters.
                If SaveDocument(ddlInv.SelectedValue, ddlToInv.SelectedValue, DocumentDate, txtNote.Text.Replace("'", "").Replace("=", ""), txtInvoice.Text.Replace("'", "").Replace("=", ""), dDueDate, resultText) = False Then
                    msgResponse.Text = resultText
                    Dim foundDoc As Boolean = False
                    Call CheckDocument(staffID, resultText, foundDoc, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initial)
                Else
                    Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same id resolution as btnSave. After a successful cancel the user leaves this page
    ''' for default.aspx with a=1 and the identity parameters.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As EventArgs) Handles btnCancelDocment.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0
            If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                docID = CInt(hdfDocumentID.Value)
                shopID = CInt(hdfDocumentShopID.Value)
                stockCountDocId = CInt(hdfStockCountDocId.Value)
                stockCountShopId = CInt(hdfStockCountShopId.Value)
            Else
                If Not (Request.QueryString("DocumentID") Is Nothing) Then
                    stockCountDocId = CInt(Request.QueryString("DocumentID"))
                End If
                If Not Request.QueryString("DocumentShopID") Is Nothing Then
                    stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
                End If
                If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                    docID = CInt(Request.QueryString("oldRequestDocId"))
                End If
                If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                    shopID = CInt(Request.QueryString("oldRequestShopId"))
                End If
            End If

            If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then
                If CancelDocument(docData, resultText) = False Then
                    msgResponse.Text = resultText
                    Dim foundDoc As Boolean = False
                    Call CheckDocument(staffID, resultText, foundDoc, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initial)
                Else
                    Response.Redirect("../default.aspx?a=1&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID"))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Opens the search page in a new window through a startup script, passing the current ids and
    ''' pms_url. The registration key KEY is shared with the other popup handlers, so only one such
    ''' script is registered per postback.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick
        If checkConHQ = True Then
            Dim Str As String = ""
            Str = "window.open('SearchTranferOrRequestDocument.aspx?Action=9&RequestFormID=CountStockAndRequestOrder&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", Str, True)
        End If
    End Sub
    ''' <summary>
    ''' After a successful approval, the Action 2 redirect reloads the pair. DisableButton then
    ''' shows it in its approved, locked form.
    ''' </summary>
    Protected Sub btnAppove_ServerClick(sender As Object, e As EventArgs) Handles btnAppove.ServerClick
        If checkConHQ = True Then
            Dim resultText As String = ""
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0
            If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                docID = CInt(hdfDocumentID.Value)
                shopID = CInt(hdfDocumentShopID.Value)
                stockCountDocId = CInt(hdfStockCountDocId.Value)
                stockCountShopId = CInt(hdfStockCountShopId.Value)
            Else
                If Not (Request.QueryString("DocumentID") Is Nothing) Then
                    stockCountDocId = CInt(Request.QueryString("DocumentID"))
                End If
                If Not Request.QueryString("DocumentShopID") Is Nothing Then
                    stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
                End If
                If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                    docID = CInt(Request.QueryString("oldRequestDocId"))
                End If
                If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                    shopID = CInt(Request.QueryString("oldRequestShopId"))
                End If
            End If

            ' Approval always uses today's date as the approve date.
            If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then
                If ApproveDocument(docData, Now.Date, resultText) = False Then
                    msgResponse.Text = resultText
                    Dim foundDoc As Boolean = False
                    Call CheckDocument(staffID, resultText, foundDoc, docData)
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initial)
                Else
                    Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Changing the source inventory rebuilds the destination list so that it only offers
    ''' destinations valid for the new source.
    ''' </summary>
    Protected Sub ddlInv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlInv.SelectedIndexChanged
        Call ToShopInfo(1, CInt(ddlInv.SelectedValue))
    End Sub
    ''' <summary>
    ''' Opens the template search with the request document ids (not the stock count ids) and both
    ''' selected inventories.
    ''' </summary>
    Protected Sub btnCreateDocumentfromTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocumentfromTemplate.ServerClick
        If checkConHQ = True Then
            Dim Str As String = ""
            Str = "window.open('SearchDocumentTemplate.aspx?Action=5&RequestFormID=RequestDocument&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", Str, True)
        End If
    End Sub
    ''' <summary>
    ''' Setting value 1 opens CrDocRequestAndTransfer with the request document ids and
    ''' DocumentTypeID. Any other value opens CRReportTransferDocument with the selected
    ''' inventories.
    ''' </summary>
    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick
        If checkConHQ = True Then
            Dim Str As String = ""
            If ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1 Then
                Str = "window.open('Report/CrDocRequestAndTransfer.aspx?docID=" & hdfDocumentID.Value & "&docShopID=" & hdfDocumentShopID.Value & "&docTypeID=" & DocumentTypeID & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Else
                Str = "window.open('Report/CRReportTransferDocument.aspx?DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&selInvID=" & ddlInv.SelectedValue & "&selToInvID=" & ddlToInv.SelectedValue & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            End If

            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", Str, True)
        End If
    End Sub

    ''' <summary>
    ''' Writes the posted request amounts into the request document row by row, then redirects with
    ''' Action 2. The ids come only from the query string, never from the hidden fields.
    ''' </summary>
    Protected Sub btnSaveRequestOrder_Click(sender As Object, e As ImageClickEventArgs) Handles btnSaveRequestOrder.Click
        Dim num As Integer = 0
        Dim requestAmount As Decimal
        If checkConHQ = True Then
            Dim countNum As Integer = 0
            Dim resultText As String = ""
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0

            Dim mID As Integer
            Dim uID As Integer
            If Not (Request.QueryString("DocumentID") Is Nothing) Then
                stockCountDocId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
            End If
            If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                docID = CInt(Request.QueryString("oldRequestDocId"))
            End If
            If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                shopID = CInt(Request.QueryString("oldRequestShopId"))
            End If
            If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then

                ' If hdfTotalRecord is missing, CInt of Nothing gives 0 and the loop is skipped.
                countNum = CInt(Request.Form("hdfTotalRecord"))
                If countNum > 0 Then
                    For num = 0 To countNum - 1
                        mID = CInt(Request.Form("hdf_m2_" & num))
                        requestAmount = 0
                        ' A blank or non-numeric request amount is stored as 0 instead of raising
                        ' an error. For example, "abc" becomes 0.
                        If IsNumeric(Request.Form("txt_2_" & num)) Then
                            requestAmount = CDec(Request.Form("txt_2_" & num))
                        End If

                        uID = CInt(Request.Form("hdf_u2_" & num))

                        ' The result of each row update is not checked. The redirect below runs
                        ' whatever the updates returned.
                        Call objInv.StockCountAndRequest_UpdateDocDetailForRequest(docData, num, mID, requestAmount, uID, resultText)
                    Next
                End If
                Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the posted counts and recalculates every request amount from them. As a result, any
    ''' request amounts typed into the request column are replaced on this save.
    ''' </summary>
    Protected Sub btnSaveStockCount_Click(sender As Object, e As ImageClickEventArgs) Handles btnSaveStockCount.Click
        Dim num As Integer = 0
        Dim countAmount As Decimal
        If checkConHQ = True Then
            Dim countNum As Integer = 0
            Dim resultText As String = ""
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0
            Dim requestAmount As Decimal
            Dim minAmount As Decimal
            Dim maxAmount As Decimal
            Dim mID As Integer
            Dim uID As Integer
            If Not (Request.QueryString("DocumentID") Is Nothing) Then
                stockCountDocId = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
            End If
            If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                docID = CInt(Request.QueryString("oldRequestDocId"))
            End If
            If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                shopID = CInt(Request.QueryString("oldRequestShopId"))
            End If
            If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then
                countNum = CInt(Request.Form("hdfTotalRecord"))

                If countNum > 0 Then
                    For num = 0 To countNum - 1
                        mID = CInt(Request.Form("hdf_m1_" & num))
                        countAmount = 0
                        ' A count that is blank or not numeric becomes 0, so that row's request
                        ' becomes the full max amount.
                        If IsNumeric(Request.Form("txt_1_" & num)) Then
                            countAmount = CDec(Request.Form("txt_1_" & num))
                        End If

                        uID = CInt(Request.Form("hdf_u1_" & num))
                        minAmount = CDec(Request.Form("hdf_mtn1_" & num))
                        maxAmount = CDec(Request.Form("hdf_mtm1_" & num))

                        ' The request fills the gap up to the max and never goes negative. With
                        ' max 50 and count 20 the request is 30. With count 60 the request is 0
                        ' instead of -10.
                        requestAmount = maxAmount - countAmount
                        If countAmount > maxAmount Then
                            requestAmount = 0
                        End If
                        ' The count and the derived request are written for the same row index,
                        ' keeping both documents aligned with the rows that ShowReport rendered.
                        Call objInv.StockCountAndRequest_UpdateDocDetailForStockCount(docData, num, mID, countAmount, uID, resultText)
                        Call objInv.StockCountAndRequest_UpdateDocDetailForRequest(docData, num, mID, requestAmount, uID, resultText)
                    Next
                End If
                Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Imports counted amounts from an uploaded CSV or TXT file. The file is saved under TextFiles
    ''' with its own name, so a later upload of the same name overwrites it. It is parsed by
    ''' ReadCSVAndText, the pair is reloaded and objInv imports the lines. Any exception is shown in
    ''' msgResponse.
    ''' </summary>
    Protected Sub btnLoadStockCount_ServerClick(sender As Object, e As EventArgs) Handles btnLoadStockCount.ServerClick
        Try
            Dim textFile As String
            Dim extension As String
            Dim tFile As String
            Dim item As Integer()
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0

            Dim xList As New List(Of ImportDocDetailFromTextFile_Data)
            Dim resultText As String = ""
            Dim notFoundCount As Integer = 0
            textFile = Path.GetFileName(flStockCount.FileName)
            tFile = Request.PhysicalApplicationPath
            tFile = tFile & "\TextFiles\"
            If flStockCount.HasFile Then
                extension = Path.GetExtension(textFile)
                ' The extension test is an exact, case-sensitive comparison, so a file with
                ' another extension is ignored and nothing is shown.
                If extension = ".csv" Or extension = ".txt" Then
                    tFile = tFile & textFile
                    flStockCount.SaveAs(tFile)
                    xList = ReadCSVAndText(textFile)
                    If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                        docID = CInt(hdfDocumentID.Value)
                        shopID = CInt(hdfDocumentShopID.Value)
                        stockCountDocId = CInt(hdfStockCountDocId.Value)
                        stockCountShopId = CInt(hdfStockCountShopId.Value)
                    Else
                        If Not (Request.QueryString("DocumentID") Is Nothing) Then
                            stockCountDocId = CInt(Request.QueryString("DocumentID"))
                        End If
                        If Not Request.QueryString("DocumentShopID") Is Nothing Then
                            stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
                        End If
                        If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                            docID = CInt(Request.QueryString("oldRequestDocId"))
                        End If
                        If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                            shopID = CInt(Request.QueryString("oldRequestShopId"))
                        End If
                    End If
                    If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then
                        ' When the import fails, the lines of the file whose MaterialID is 0 after
                        ' this call are listed as unknown materials. On success the page reloads
                        ' through the Action 2 redirect.
                        If objInv.StockCountAndRequest_ImportMaterialTextFileToStockCountDocument(xList, docData, item, resultText) = False Then
                            Dim sb As New System.Text.StringBuilder()
                            sb.Append("<h1><span syle=""color:rad;"">Not found materials.</span></h1>")

                            sb.Append("<table class=""adminlist"" cellspacing""1"">")
                            sb.Append("<thead>")
                            sb.Append("<tr style=""height:30px;"">")
                            sb.Append("<th style=""width:10%;"">#</th>")
                            sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">Code</th>")
                            sb.Append(" <th nowrap=""nowrap"">Name</th>")
                            sb.Append("</tr>")
                            sb.Append("</thead>")
                            sb.Append("<tbody>")
                            If xList.Count > 0 Then
                                For j As Integer = 0 To xList.Count - 1
                                    If xList(j).MaterialID = 0 Then
                                        If notFoundCount = 0 Then
                                            sb.Append("<tr class=""row1"">")
                                            notFoundCount = 1
                                        Else
                                            sb.Append("<tr class=""row0"">")
                                            notFoundCount = 0
                                        End If
                                        ' The number shown is the position among the non-blank
                                        ' file lines. Only lines with no matching material get a
                                        ' row, so the numbers can have gaps.
                                        sb.Append("<td style=""text-align:center;"">" & (j + 1) & ".</td>")
                                        sb.Append(" <td style=""text-align:left;"">" & xList(j).MaterialCode & "</td>")
                                        sb.Append(" <td style=""text-align:left;"">" & xList(j).MaterialName & "</td>")
                                        sb.Append("</tr>")
                                    End If
                                Next
                            End If
                            sb.Append("</tbody>")
                            sb.Append("<tfoot>")
                            sb.Append("<tr>")
                            sb.Append("<td colspan=""3"">")
                            sb.Append("<div class=""pagination"">")
                            sb.Append("</div>")
                            sb.Append("</td>")
                            sb.Append("</tr>")
                            sb.Append("</tfoot>")
                            sb.Append("</table>")
                            NotFoundMaterialList.InnerHtml = sb.ToString()
                            msErrorStockCount.Visible = True
                        Else
                            Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved file back from TextFiles. Each non-blank line is split on commas: the first
    ''' field is the material code and the second is the amount, converted with CDec, and any
    ''' further fields are ignored. For example, "M001,12.5" gives code M001 and amount 12.5. A line
    ''' with no comma, or an amount that is not a number, throws, which the calling handler catches.
    ''' </summary>
    Function ReadCSVAndText(ByVal fileName As String) As List(Of ImportDocDetailFromTextFile_Data)
        Dim xList As New List(Of ImportDocDetailFromTextFile_Data)
        Dim fName As String
        Dim tFile As String
        Dim count As Integer = 0
        fName = Path.GetFileName(fileName)
        tFile = Request.PhysicalApplicationPath
        tFile = tFile & "\TextFiles\"
        tFile = tFile & fName
        Using reader As StreamReader = File.OpenText(tFile)
            While reader.EndOfStream = False
                Dim line As String = reader.ReadLine()

                If Trim(line) <> "" Then
                    Dim x As New ImportDocDetailFromTextFile_Data
                    ' The code is used as it appears in the file, without trimming, so spaces
                    ' around it stay part of the code.
                    x.MaterialCode = Split(line, ",")(0)
                    x.Amount = CDec(Split(line, ",")(1))

                    xList.Add(x)
                End If
            End While
        End Using
        Return xList
    End Function

    ''' <summary>
    ''' Same flow as btnLoadStockCount, but the lines go into the request document. A failure is
    ''' reported through msErrorRequestOrder, using the same NotFoundMaterialList area.
    ''' </summary>
    Protected Sub btnLoadRequestOrder_ServerClick(sender As Object, e As EventArgs) Handles btnLoadRequestOrder.ServerClick
        Try
            Dim textFile As String
            Dim extension As String
            Dim tFile As String
            Dim item As Integer()
            Dim docID As Integer = 0
            Dim shopID As Integer = 0
            Dim stockCountDocId As Integer = 0
            Dim stockCountShopId As Integer = 0

            Dim xList As New List(Of ImportDocDetailFromTextFile_Data)
            Dim resultText As String = ""
            Dim notFoundCount As Integer = 0
            textFile = Path.GetFileName(flRequestOrder.FileName)
            tFile = Request.PhysicalApplicationPath
            tFile = tFile & "\TextFiles\"
            If flRequestOrder.HasFile Then
                extension = Path.GetExtension(textFile)
                If extension = ".csv" Or extension = ".txt" Then
                    tFile = tFile & textFile
                    flRequestOrder.SaveAs(tFile)
                    xList = ReadCSVAndText(textFile)
                    If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                        docID = CInt(hdfDocumentID.Value)
                        shopID = CInt(hdfDocumentShopID.Value)
                        stockCountDocId = CInt(hdfStockCountDocId.Value)
                        stockCountShopId = CInt(hdfStockCountShopId.Value)
                    Else
                        If Not (Request.QueryString("DocumentID") Is Nothing) Then
                            stockCountDocId = CInt(Request.QueryString("DocumentID"))
                        End If
                        If Not Request.QueryString("DocumentShopID") Is Nothing Then
                            stockCountShopId = CInt(Request.QueryString("DocumentShopID"))
                        End If
                        If Not (Request.QueryString("oldRequestDocId") Is Nothing) Then
                            docID = CInt(Request.QueryString("oldRequestDocId"))
                        End If
                        If Not (Request.QueryString("oldRequestShopId") Is Nothing) Then
                            shopID = CInt(Request.QueryString("oldRequestShopId"))
                        End If
                    End If

                    If LoadNewDocument(stockCountDocId, stockCountShopId, 0, 0, docID, shopID, resultText) = True Then

                        ' When the import fails, the lines whose MaterialID is still 0 are listed.
                        ' On success the page reloads with Action 2.
                        If objInv.StockCountAndRequest_ImportMaterialTextFileToRequestDocument(xList, docData, item, resultText) = False Then
                            Dim sb As New System.Text.StringBuilder()
                            sb.Append("<span><b>Not found materials.</b></span>")
                            sb.Append("<table class=""adminlist"" cellspacing""1"">")
                            sb.Append("<thead>")
                            sb.Append("<tr style=""height:30px;"">")
                            sb.Append("<th style=""width:10%;"">#</th>")
                            sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">Code</th>")
                            sb.Append(" <th nowrap=""nowrap"">Name</th>")
                            sb.Append("</tr>")
                            sb.Append("</thead>")
                            sb.Append("<tbody>")

                            If xList.Count > 0 Then

                                For j As Integer = 0 To xList.Count - 1
                                    If xList(j).MaterialID = 0 Then
                                        If notFoundCount = 0 Then
                                            sb.Append("<tr class=""row1"">")
                                            notFoundCount = 1
                                        Else
                                            sb.Append("<tr class=""row0"">")
                                            notFoundCount = 0
                                        End If
                                        sb.Append("<td style=""text-align:center;"">" & (j + 1) & ".</td>")
                                        sb.Append(" <td style=""text-align:left;"">" & xList(j).MaterialCode & "</td>")
                                        sb.Append(" <td style=""text-align:left;"">" & xList(j).MaterialName & "</td>")
                                        sb.Append("</tr>")
                                    End If
                                Next


                            End If
                            sb.Append("</tbody>")
                            sb.Append("<tfoot>")
                            sb.Append("<tr>")
                            sb.Append("<td colspan=""3"">")
                            sb.Append("<div class=""pagination"">")
                            sb.Append("</div>")
                            sb.Append("</td>")
                            sb.Append("</tr>")
                            sb.Append("</tfoot>")
                            sb.Append("</table>")
                            NotFoundMaterialList.InnerHtml = sb.ToString()
                            msErrorRequestOrder.Visible = True
                        Else
                            Response.Redirect("CountStockAndRequestOrder.aspx?Action=2&DocumentID=" & hdfStockCountDocId.Value & "&DocumentShopID=" & hdfStockCountShopId.Value & "&oldRequestDocId=" & hdfDocumentID.Value & "&oldRequestShopId=" & hdfDocumentShopID.Value & pms_url)
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' ShowReport takes one of these values as its second argument. Every call in this class passes
    ''' Initial.
    ''' </summary>
    Public Enum FocusControl
        Initial = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum
End Class
