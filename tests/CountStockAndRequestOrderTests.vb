<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'The jobs of the count stock and request order page, run on the started site as a signed-in browser does.
Public Class CountStockAndRequestOrderTests
    ''' <summary>
    ''' Each test gets its own Site and so its own cookies, but all tests share one running site and
    ''' one database, which is why the assembly turns off parallel runs.
    ''' </summary>
    ReadOnly Web As New Site

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts signed in as staff 1.
        Web.SignIn(1, "manager")
    End Sub

    Private Shared Function Amounts(ByVal documentID As Integer) As String
        ' The amounts of the document's lines, joined in MaterialID order and rounded to whole
        ' numbers, so a stored 12.5 reads back as 13.
        Return CStr(Site.Query("SELECT GROUP_CONCAT(FORMAT(Amount, 0) ORDER BY MaterialID) FROM docdetail WHERE DocumentID = @p0", documentID))
    End Function

    Private Shared Sub CancelWorkingDocuments(ByVal staffID As Integer)
        ' Sets the staff's working documents (status 1) to cancelled (0), so the page next opens
        ' in the new-document state instead of reopening one.
        Site.Query("UPDATE document SET DocumentStatus = 0 WHERE InsertStaffID = @p0 AND DocumentStatus = 1", staffID)
    End Sub

    <Fact>
    Public Sub OpenShowsTheTextsListsAndNewDocumentStateThenTheWorkingDocument()
        ' Staff 3 must have no working document before the checks below; its page is opened with
        ' role 1 and inventory 2.
        CancelWorkingDocuments(3)
        Web.SignIn(3, "branch")
        Web.Open(Site.PageUrl(3, 1, 2))
        For Each text As String In {"Count Stock and Request Order", ">Create<", ">Search<", ">Status<", ">To inventory<", ">Due date<", ">Code<", ">Request<", "Approve this document?"}
            Assert.Contains(text, Web.Html)
        Next
        Assert.Contains("<span id=""lbDocumentStatus"">-</span>", Web.Html)
        ' The inventory list follows InvenID 2, the to-inventory list picks 1, the document day is
        ' today and the due day shows -1, the no-date entry.
        Assert.Equal({"2", "1", CStr(Now.Day), "-1"}, {Web.Selected("ddlInv"), Web.Selected("ddlToInv"), Web.Selected("RdoDocs_DdlDay"), Web.Selected("RdoDues_DdlDay")})
        Assert.DoesNotContain("disabled", Web.Tag("btnCreateDocument") & Web.Tag("btnSeachDocument"))
        Assert.Contains("disabled", Web.Tag("btnSave") & Web.Tag("btnAppove"))
        Dim docID As Integer = Web.CreateDocument(3, 1, 2)
        Web.Open(Site.PageUrl(3, 1, 2))
        Assert.Contains("<span id=""lbDocumentStatus"">Working</span>", Web.Html)
        Assert.Contains("id=""hdfStockCountDocId"" name=""hdfStockCountDocId"" value=""" & docID & """", Web.Html)
    End Sub

    <Fact>
    Public Sub VisitorsAndAddressesWithoutANumberAreSignedOut()
        Dim visitor As New Site
        visitor.Open(Site.PageUrl(1, 1, 1))
        Assert.StartsWith(Site.Root & "login.aspx", visitor.Url)
        For Each address As String In {Site.PageUrl(1, 1, 1).Replace("StaffRoleID=1", "StaffRoleID=x"), Site.PageUrl(2, 2, 1), Site.PageUrl(1, 2, 1)}
            Web.Open(address)
            Assert.StartsWith(Site.Root & "login.aspx", Web.Url)
            Web.SignIn(1, "manager")
        Next
        Web.Open(Site.PageUrl(1, 1, 1).Replace("LangID=1&", ""))
        Web.Open(Site.PageUrl(1, 1, 1))
        Assert.StartsWith(Site.Root & "login.aspx", Web.Url)
    End Sub

    <Fact>
    Public Sub CreateMakesTheLinkedPairWithALineForEachMaterialOfTheSetting()
        Dim docID As Integer = Web.CreateDocument()
        ' The redirect after create carries the request document's ID as oldRequestDocId next to
        ' the stock count DocumentID.
        Dim requestID As Integer = Web.Arg("oldRequestDocId")
        Assert.Contains("Action=1", Web.Url)
        ' The stock count document is type 24, working, dated today, by staff 1, and points at the
        ' request document, which is type 17.
        Assert.Equal(CLng(requestID), Site.Query("SELECT RequestDocumentID FROM document WHERE DocumentID = @p0 AND DocumentTypeID = 24 AND DocumentStatus = 1 AND DocumentDate = CURDATE() AND InsertStaffID = 1", docID))
        Assert.Equal(17, Site.Query("SELECT DocumentTypeID FROM document WHERE DocumentID = @p0 AND DocumentStatus = 1", requestID))
        Assert.Equal("0,0,0,0", Amounts(docID))
        Assert.Equal("0,0,0,0", Amounts(requestID))
        ' The fourth material's row shows its min and max, then a count input named txt_1_3:
        ' section 1 holds counts, section 2 requests, then the zero-based row.
        Assert.Matches("M004</td> <td[^>]*>Napkin</td> <td[^>]*>100.00</td> <td[^>]*>500.00</td><td[^>]*><input[^>]*id=""txt_1_3""", Web.Html)
    End Sub

    <Fact>
    Public Sub SaveStoresTheHeaderOnBothDocumentsAndADashDueDateAsNone()
        Dim docID As Integer = Web.CreateDocument()
        Dim dueDate As New Date(Now.Year + 1, 1, 20)
        ' Posting __EVENTTARGET as btnSave is the postback the page's script sends for a click on
        ' that control.
        Web.Post("__EVENTTARGET", "btnSave", "txtNote", "weekly count", "txtInvoice", "INV-7", "RdoDues_DdlDay", "20", "RdoDues_DdlMonth", "1", "RdoDues_DdlYear", CStr(dueDate.Year))
        Assert.Contains("Action=2", Web.Url)
        Assert.Contains("value=""weekly count""", Web.Html)
        Assert.Contains("Updated by: </span><span>Anna  Manager", Web.Html)
        Assert.Equal({"20", "1", CStr(dueDate.Year)}, {Web.Selected("RdoDues_DdlDay"), Web.Selected("RdoDues_DdlMonth"), Web.Selected("RdoDues_DdlYear")})
        ' Counting both IDs under the same header filter checks that the save wrote the stock
        ' count and the request document alike; MySQL returns COUNT as a Long.
        Const saved As String = "SELECT COUNT(*) FROM document WHERE DocumentID IN (@p0, @p1) AND ShopID = 1 AND ToShopID = 2 AND DocumentNote = 'weekly count' AND InvoiceRef = 'INV-7' AND UpdateStaffID = 1 AND "
        Assert.Equal(2L, Site.Query(saved & "DueDate = @p2", docID, Web.Arg("oldRequestDocId"), dueDate))
        Web.Post("__EVENTTARGET", "btnSave", "RdoDues_DdlDay", "-1", "RdoDues_DdlMonth", "-1", "RdoDues_DdlYear", "-1")
        Assert.Equal(2L, Site.Query(saved & "DueDate IS NULL", docID, Web.Arg("oldRequestDocId")))
        Assert.Equal("-1", Web.Selected("RdoDues_DdlYear"))
    End Sub

    <Fact>
    Public Sub SavingCountsSetsRequestToMaxLessCountOrZeroPastMax()
        Dim docID As Integer = Web.CreateDocument()
        ' An image button click posts name.x and name.y; Site.Form leaves image inputs out, so
        ' they are added here. The blank count is stored as 0.
        Web.Post("btnSaveStockCount.x", "1", "btnSaveStockCount.y", "1", "txt_1_0", "20", "txt_1_1", "25", "txt_1_2", "", "txt_1_3", "500")
        Assert.Equal("20,25,0,500", Amounts(docID))
        ' Request is max less count, floored at zero: row 4 has max 500, so count 500 leaves 0;
        ' row 3 was blank, so its 48 is its whole max; row 1 gives 30 from count 20.
        Assert.Equal("30,0,48,0", Amounts(Web.Arg("oldRequestDocId")))
        Assert.Contains("id=""txt_2_0"" value=""30.00""", Web.Html)
    End Sub

    <Fact>
    Public Sub SavingRequestsStoresTheTypedAmounts()
        Dim docID As Integer = Web.CreateDocument()
        ' txt_2_0 is not posted, so its rendered value is sent; 12.5 is kept and shown as 12.50.
        Web.Post("btnSaveRequestOrder.x", "1", "btnSaveRequestOrder.y", "1", "txt_2_1", "7", "txt_2_2", "", "txt_2_3", "12.5")
        Assert.Equal("0,7,0,13", Amounts(Web.Arg("oldRequestDocId")))
        Assert.Equal("0,0,0,0", Amounts(docID))
        Assert.Contains("id=""txt_2_3"" value=""12.50""", Web.Html)
    End Sub

    <Fact>
    Public Sub UploadingACountFileSetsTheCounts()
        Dim docID As Integer = Web.CreateDocument()
        ' Each line of the file is a material code and an amount; the upload is posted as a click
        ' on btnLoadStockCount.
        Web.Upload("flStockCount", "count.csv", "M001,3" & vbLf & "M004,120" & vbLf, "btnLoadStockCount")
        Assert.Contains("Action=2", Web.Url)
        Assert.Equal("3,0,0,120", Amounts(docID))
    End Sub

    <Fact>
    Public Sub UploadingUnknownCodesListsThemAndOtherFileTypesAreIgnored()
        Dim docID As Integer = Web.CreateDocument()
        ' A .txt file is read too: M002 gets 4 while the unknown X999 is listed with a warning,
        ' and an .xls upload after it changes nothing.
        Web.Upload("flStockCount", "count.txt", "X999,5" & vbLf & "M002,4" & vbLf, "btnLoadStockCount")
        Assert.Matches("Not found materials.*X999", Web.Html)
        Assert.Contains("Some materials were not found.", Web.Html)
        Assert.Equal("0,4,0,0", Amounts(docID))
        Web.Upload("flStockCount", "count.xls", "M001,9" & vbLf, "btnLoadStockCount")
        Assert.Equal("0,4,0,0", Amounts(docID))
    End Sub

    <Fact>
    Public Sub UploadingARequestFileSetsTheRequests()
        Dim docID As Integer = Web.CreateDocument()
        Web.Upload("flRequestOrder", "request.csv", "M002,9" & vbLf & "Y1,1" & vbLf, "btnLoadRequestOrder")
        Assert.Matches("Not found materials.*Y1", Web.Html)
        Assert.Equal("0,9,0,0", Amounts(Web.Arg("oldRequestDocId")))
        Assert.Equal("0,0,0,0", Amounts(docID))
    End Sub

    <Fact>
    Public Sub ApproveClosesBothDocumentsAndShowsThemReadOnly()
        Dim docID As Integer = Web.CreateDocument()
        Web.Post("__EVENTTARGET", "btnAppove")
        Assert.Equal(2L, Site.Query("SELECT COUNT(*) FROM document WHERE DocumentID IN (@p0, @p1) AND DocumentStatus = 2 AND ApproveStaffID = 1 AND ApproveDate = CURDATE()", docID, Web.Arg("oldRequestDocId")))
        Assert.Contains("<span id=""lbDocumentStatus"">Approved</span>", Web.Html)
        Assert.Contains("Approve by: </span><span>Anna  Manager", Web.Html)
        Assert.DoesNotContain("txt_1_0", Web.Html)
        Assert.DoesNotContain("disabled", Web.Tag("btnPrint"))
        Assert.Contains("display:none", Web.Tag("btnSave") & Web.Tag("btnAppove") & Web.Tag("btnCancelDocment"))
    End Sub

    <Fact>
    Public Sub CancelClosesBothDocumentsAndLeavesTheNewDocumentState()
        ' With no older working document, create makes a fresh pair, and the test takes the
        ' request document's ID as one less than the stock count ID.
        CancelWorkingDocuments(1)
        Dim docID As Integer = Web.CreateDocument()
        Web.Post("__EVENTTARGET", "btnCancelDocment")
        ' Cancel sends the browser to the default page with a=1 and the staff's query values.
        Assert.Equal(Site.Root & "default.aspx?a=1&LangID=1&StaffID=1&StaffRoleID=1&InvenID=1", Web.Url)
        Assert.Equal(2L, Site.Query("SELECT COUNT(*) FROM document WHERE DocumentID IN (@p0, @p1) AND DocumentStatus = 0 AND CancelStaffID = 1", docID, docID - 1))
        ' Following the default page's link back to the count page, with &amp; decoded, shows no
        ' document: the cancelled pair is not resumed.
        Web.Open(Site.Root & Regex.Match(Web.Html, "href=""(Inventory/CountStockAndRequestOrder.aspx[^""]*)""").Groups(1).Value.Replace("&amp;", "&"))
        Assert.Contains("<span id=""lbDocumentStatus"">-</span>", Web.Html)
    End Sub

    <Fact>
    Public Sub AStaffWithoutTheRightCanNeitherApproveNorCancel()
        Web.SignIn(2, "clerk")
        Dim docID As Integer = Web.CreateDocument(2, 2, 1)
        Assert.Contains("disabled", Web.Tag("btnAppove"))
        Assert.Contains("disabled", Web.Tag("btnCancelDocment"))
        Dim form As String = Web.Html
        For Each button As String In {"btnAppove", "btnCancelDocment"}
            ' Restoring the saved page lets each button be posted from the same form; disabled
            ' inputs are left out of the post, but __EVENTTARGET names the button directly.
            Web.Html = form
            Web.Post("__EVENTTARGET", button)
            Assert.Contains("This staff is not allowed to do this.", Web.Html)
        Next
        Assert.Equal(1, Site.Query("SELECT DocumentStatus FROM document WHERE DocumentID = @p0", docID))
    End Sub

    <Fact>
    Public Sub SearchListsTheDocumentsAndOpensTheChosenOne()
        Dim docID As Integer = Web.CreateDocument()
        Dim number As String = CStr(Site.Query("SELECT DocumentNumber FROM document WHERE DocumentID = @p0", docID))
        ' The search click answers with a script that opens the search page in Action 9; the test
        ' opens that address itself.
        Web.Post("__EVENTTARGET", "btnSeachDocument")
        Web.Open(Site.Root & "Inventory/" & Regex.Match(Web.Html, "window.open\('(SearchTranferOrRequestDocument.aspx\?Action=9[^']*)'").Groups(1).Value)
        ' The row for the new document: its number as a link, a date, Working and HQ. The href is
        ' HTML-encoded, so it is decoded before opening.
        Dim link As Match = Regex.Match(Web.Html, "<a href=""([^""]*)""[^>]*>" & number & "</a></td><td>[-0-9]+</td><td>Working</td><td>HQ</td>")
        Assert.Contains("Action=3&amp;ModeEdit=1&amp;DocumentID=" & docID & "&amp;", link.Value)
        Web.Open(Site.Root & "Inventory/" & WebUtility.HtmlDecode(link.Groups(1).Value))
        Assert.Contains("<span id=""lbDocumentNumber"">" & number & "</span>", Web.Html)
        Assert.Contains("txt_1_0", Web.Html)
    End Sub

    <Fact>
    Public Sub PrintOpensTheRequestOrderReport()
        Dim docID As Integer = Web.CreateDocument()
        ' 42 is requested for the fourth material, then the pair is approved and printed, so the
        ' report has one line to check.
        Web.Post("btnSaveRequestOrder.x", "1", "btnSaveRequestOrder.y", "1", "txt_2_3", "42")
        Web.Post("__EVENTTARGET", "btnAppove")
        Web.Post("__EVENTTARGET", "btnPrint")
        Web.Open(Site.Root & "Inventory/" & Regex.Match(Web.Html, "window.open\('(Report/CRReportTransferDocument.aspx\?DocumentID=[^']*)'").Groups(1).Value)
        ' The report title names the request document, taken as the ID before the stock count,
        ' which has RequestDocumentID 0.
        Assert.Contains("Request order " & CStr(Site.Query("SELECT DocumentNumber FROM document WHERE RequestDocumentID = 0 AND DocumentID = @p0", docID - 1)), Web.Html)
        Assert.Contains("From: HQ", Web.Html)
        Assert.Contains("<td>M004</td><td>Napkin</td><td>42.00</td><td>piece</td>", Web.Html)
    End Sub

    <Fact>
    Public Sub CreateFromTemplateShowsOnlyWhenTheFeatureIsOn()
        Web.Open(Site.PageUrl(1, 1, 1))
        Assert.Contains("display:none", Web.Tag("btnCreateDocumentfromTemplate"))
        ' The feature flag lives in the shared database, so Finally switches it back off even when
        ' an assertion fails, leaving the button hidden for the other tests.
        Try
            Site.Query("UPDATE property SET PropertyValue = '1' WHERE PropertyName = 'HasTemplateFeature'")
            Web.Open(Site.PageUrl(1, 1, 1))
            Assert.DoesNotContain("display:none", Web.Tag("btnCreateDocumentfromTemplate"))
            Web.Post("__EVENTTARGET", "btnCreateDocumentfromTemplate")
            Assert.Contains("window.open('SearchDocumentTemplate.aspx?Action=5&RequestFormID=RequestDocument&", Web.Html)
        Finally
            Site.Query("UPDATE property SET PropertyValue = '0' WHERE PropertyName = 'HasTemplateFeature'")
        End Try
    End Sub

    <Fact>
    Public Sub ChangingTheInventoryRefillsTheToInventoryList()
        ' Matches a to-inventory list with exactly one option, its value and name filled in by
        ' String.Format.
        Const toInventories As String = "<select name=""ddlToInv""[^>]*>\s*<option (selected=""selected"" )?value=""{0}"">{1}</option>\s*</select>"
        Web.CreateDocument()
        Assert.Matches(String.Format(toInventories, 2, "Branch 1"), Web.Html)
        ' Posting ddlInv as the event target with value 2 is the postback a list change makes:
        ' inventory 1 offered Branch 1, inventory 2 offers HQ.
        Web.Post("__EVENTTARGET", "ddlInv", "ddlInv", "2")
        Assert.Matches(String.Format(toInventories, 1, "HQ"), Web.Html)
    End Sub

    <Fact>
    Public Sub OpeningByAddressShowsTheDocumentOrFallsBackWithTheError()
        Dim docID As Integer = Web.CreateDocument()
        ' Takes the document part of the redirect address, from &DocumentID up to before &LangID,
        ' to reuse in the addresses below.
        Dim ids As String = Regex.Match(Web.Url, "&DocumentID=.*(?=&LangID)").Value
        Web.Open(Site.PageUrl(1, 1, 1, "&Action=4" & ids))
        Assert.Contains("display:none", Web.Tag("xHeader") & Web.Tag("xButton"))
        Assert.Contains("id=""txt_1_0""", Web.Html)
        Web.Open(Site.PageUrl(1, 1, 1, "&Action=3&ModeEdit=1" & ids))
        Assert.DoesNotContain("display:none", Web.Tag("xHeader"))
        Assert.Contains("id=""txt_1_0""", Web.Html)
        ' DocumentID 0 gives a not-found message, and the page falls back to the staff's working
        ' document.
        Web.Open(Site.PageUrl(1, 1, 1, "&Action=2&DocumentID=0&DocumentShopID=1&oldRequestDocId=0&oldRequestShopId=0"))
        Assert.Contains("Document 0 not found.", Web.Html)
        Assert.Contains("<span id=""lbDocumentStatus"">Working</span>", Web.Html)
        Assert.Contains("id=""hdfStockCountDocId"" name=""hdfStockCountDocId"" value=""" & docID & """", Web.Html)
    End Sub

    <Fact>
    Public Sub ReloadReadsThePageAddressAgain()
        Web.Open(Site.PageUrl(1, 1, 1))
        Assert.Contains("onclick=""location.href = location.href;""", Web.Tag("btnReload"))
    End Sub

    <Fact>
    Public Sub TheLanguageFileGivesTheTextsOfAFormSectionAndLanguage()
        Dim file As String = Site.Src & "Resources/Language02.xml"
        ' Form 10017, section 3, with -1 gives the seven column headings in this order, while 9 in
        ' that place gives the single Reload text of section 1; language 2 and form 10018 give
        ' nothing from this file.
        Assert.Equal({"Code", "Name", "Min", "Max", "Count", "Request", "Unit"}, pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 3, -1, 1, file).Select(Function(x) x.Lang))
        Assert.Equal("Reload", pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 1, 9, 1, file).Single().Lang)
        Assert.Empty(pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10017, 3, -1, 2, file))
        Assert.Empty(pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10018, 3, -1, 1, file))
    End Sub
End Class
