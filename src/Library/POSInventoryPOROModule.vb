Imports POSMySQL

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' One document line. Code, name and unit name come from the joins in LoadLines.
    ''' </summary>
    Public Class DocDetail_Data
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
    End Class

    ''' <summary>
    ''' A document header. The default status -1 means no header has been loaded, and IsWorking
    ''' refuses it. DueDate keeps the Date default when the column is NULL.
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentTypeName As String = ""
        Public DocumentNumber As String = ""
        Public DocumentStatus As Integer = -1
        Public DocumentDate As Date
        Public DueDate As Date
        Public InvoiceRef As String = ""
        Public DocumentNote As String = ""
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public ApproveDocStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' Filled by LoadLines in material-code order.
        ''' </summary>
        Public DocDetailList As New List(Of DocDetail_Data)
    End Class

    ''' <summary>
    ''' One line's minimum or maximum from the stock request setting. The lists are matched to the
    ''' stock count lines by index.
    ''' </summary>
    Public Class MaterialAmount_Data
        Public DisplayAmount As Decimal
    End Class

    ''' <summary>
    ''' A stock count document, its linked request order document, and min and max lists that run
    ''' parallel to StockCountDocumentData.DocDetailList.
    ''' </summary>
    Public Class StockCountAndRequestDocument_Data
        Public StockCountDocumentData As New Document_Data
        Public RequestDocumentData As New Document_Data
        Public MaterialMinAmountList As New List(Of MaterialAmount_Data)
        Public MaterialMaxAmountList As New List(Of MaterialAmount_Data)
    End Class

    ''' <summary>
    ''' One imported row. ImportMaterial fills MaterialID and MaterialName when the code is found,
    ''' and MaterialID stays 0 when it is not.
    ''' </summary>
    Public Class ImportDocDetailFromTextFile_Data
        Public MaterialCode As String = ""
        Public Amount As Decimal
        Public MaterialID As Integer
        Public MaterialName As String = ""
    End Class

    ''' <summary>
    ''' Bound to one connection, staff and inventory. The staff's permissions are read once in the
    ''' constructor and then used by the permission checks and ChangeStatus.
    ''' </summary>
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' Equals the "Working" value of Documents.Status. Only documents with this status can be
        ''' changed.
        ''' </summary>
        Const DocumentWorking As Integer = 1
        Private objCnn As MySqlConnection
        Private staffID As Integer
        Private invID As Integer
        ''' <summary>
        ''' These stay False when the staff has no row, so every action that needs a permission is
        ''' refused.
        ''' </summary>
        Private canCreate, canApprove, canCancel As Boolean

        ''' <summary>
        ''' objDB and langID are not used; the connection is kept for every later call.
        ''' </summary>
        Public Sub New(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT r.CanCreate, r.CanApprove, r.CanCancel FROM staff s JOIN staffrole r ON r.StaffRoleID = s.StaffRoleID WHERE s.StaffID = @p0", staffID).ExecuteReader()
                If rd.Read() Then
                    canCreate = rd.GetBoolean(0)
                    canApprove = rd.GetBoolean(1)
                    canCancel = rd.GetBoolean(2)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Returns the role's CanCreate flag.
        ''' </summary>
        Public Function StaffCanPODocument() As Boolean
            Return canCreate
        End Function

        Public Function StaffCanApproveDocument() As Boolean
            Return canApprove
        End Function

        Public Function StaffCanCancelDocument() As Boolean
            Return canCancel
        End Function

        'A stock count document and its linked request order document, dated today, one line a material of the stock request setting.
        Public Function StockCountAndRequest_NewDocument(ByVal stockRequestID As Integer, ByVal status As Integer, ByVal docData As StockCountAndRequestDocument_Data, ByRef resultText As String) As Boolean
            ' Both document type ids come from the setting row, and a missing setting stops the
            ' method before anything is inserted.
            Dim stockTypeID, requestTypeID As Integer
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT StockDocumentTypeID, RequestDocumentTypeID FROM stockcountrequestsetting WHERE StockRequestID = @p0", stockRequestID).ExecuteReader()
                If Not rd.Read() Then
                    resultText = "Stock request setting " & stockRequestID & " not found."
                    Return False
                End If
                stockTypeID = rd.GetInt32(0)
                requestTypeID = rd.GetInt32(1)
            End Using
            ' The request order document is inserted first, so that its new id can be stored as
            ' the stock count document's RequestDocumentID. The request document's own
            ' RequestDocumentID is 0.
            Dim requestDocID As Integer = InsertDocument(stockRequestID, requestTypeID, status, 0)
            Dim stockDocID As Integer = InsertDocument(stockRequestID, stockTypeID, status, requestDocID)
            ' Reloads both documents from the database so that docData holds the stored rows. The
            ' new request id is passed as oldRequestDocId, and both shops are this inventory.
            Return StockCountAndRequest_LoadDocument(stockRequestID, stockDocID, invID, 0, 0, requestDocID, invID, docData, resultText)
        End Function

        Private Function InsertDocument(ByVal stockRequestID As Integer, ByVal documentTypeID As Integer, ByVal status As Integer, ByVal requestDocID As Integer) As Integer
            ' The number is the type's header followed by the count of existing documents of that
            ' type plus one, padded to 5 digits. For example, header "SC" with 41 such documents
            ' gives "SC00042". The date is the database's current date.
            Dim cmd As MySqlCommand = NewCommand(objCnn, "INSERT INTO document (ShopID, DocumentTypeID, DocumentNumber, DocumentStatus, DocumentDate, InsertStaffID, RequestDocumentID) " &
                "SELECT @p0, @p1, CONCAT(t.DocumentTypeHeader, LPAD((SELECT COUNT(*) + 1 FROM document WHERE DocumentTypeID = @p1), 5, '0')), @p2, CURDATE(), @p3, @p4 FROM documenttype t WHERE t.DocumentTypeID = @p1",
                invID, documentTypeID, status, staffID, requestDocID)
            cmd.ExecuteNonQuery()
            ' LastInsertedId is the auto-increment id of the row this command just inserted.
            Dim docID As Integer = CInt(cmd.LastInsertedId)
            ' Adds one line for each material in the setting, with amount 0 and the material's own
            ' unit, so both documents start with the same materials.
            NewCommand(objCnn, "INSERT INTO docdetail (DocumentID, MaterialID, UnitID, Amount) SELECT @p0, m.MaterialID, m.UnitID, 0 FROM stockrequestmaterial s JOIN material m ON m.MaterialID = s.MaterialID WHERE s.StockRequestID = @p1 ORDER BY m.MaterialCode",
                docID, stockRequestID).ExecuteNonQuery()
            Return docID
        End Function

        'The stock count document, its request order document (the one given, else the linked one), their lines and each line's min and max.
        Public Function StockCountAndRequest_LoadDocument(ByVal stockRequestID As Integer, ByVal stockCountDocID As Integer, ByVal stockCountShopID As Integer, ByVal oldStockCountDocId As Integer, ByVal oldStockCountShopId As Integer, ByVal oldRequestDocId As Integer, ByVal oldRequestShopId As Integer, ByVal docData As StockCountAndRequestDocument_Data, ByRef resultText As String) As Boolean
            Dim stockDoc As New Document_Data
            Dim requestDoc As New Document_Data
            ' LoadHeader returns the stock count document's linked request id, or -1 when the
            ' document is not found for that shop.
            Dim requestDocID As Integer = LoadHeader(stockCountDocID, stockCountShopID, stockDoc)
            If requestDocID < 0 Then
                resultText = "Document " & stockCountDocID & " not found."
                Return False
            End If
            ' By default the linked request is looked up in the stock count document's shop. A
            ' positive oldRequestDocId replaces both the id and the shop.
            Dim requestShopID As Integer = stockCountShopID
            If oldRequestDocId > 0 Then
                requestDocID = oldRequestDocId
                requestShopID = oldRequestShopId
            End If
            ' For example, stock document 12 linked to 11 with oldRequestDocId 0 loads request 11
            ' in the same shop, whereas oldRequestDocId 15 with shop 4 loads request 15 in shop 4.
            ' A request document's own link is 0, not -1, so it passes this test.
            If LoadHeader(requestDocID, requestShopID, requestDoc) < 0 Then
                resultText = "Request order document " & requestDocID & " not found."
                Return False
            End If
            ' Cleared only after both headers are found, so a failed load leaves docData
            ' unchanged, and a repeated load does not stack up min and max entries.
            docData.MaterialMinAmountList.Clear()
            docData.MaterialMaxAmountList.Clear()
            ' Only the stock count lines add min and max entries, which keeps the lists aligned
            ' with its DocDetailList by index.
            LoadLines(stockDoc, stockRequestID, docData)
            ' Passing Nothing loads the request lines without min and max.
            LoadLines(requestDoc, stockRequestID, Nothing)
            docData.StockCountDocumentData = stockDoc
            docData.RequestDocumentData = requestDoc
            Return True
        End Function

        'Fills doc with the header of that document and returns the id of its linked request order document, or -1 when there is none such.
        Private Function LoadHeader(ByVal docID As Integer, ByVal shopID As Integer, ByVal doc As Document_Data) As Integer
            ' Matches both id and shop. Column 13 is the linked request order document id, which
            ' the method returns.
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT d.DocumentID, d.ShopID, t.DocumentTypeName, d.DocumentNumber, d.DocumentStatus, d.DocumentDate, d.DueDate, d.InvoiceRef, d.DocumentNote, " &
                    "d.InsertStaffID, d.UpdateStaffID, d.ApproveStaffID, d.CancelStaffID, d.RequestDocumentID FROM document d JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID WHERE d.DocumentID = @p0 AND d.ShopID = @p1",
                    docID, shopID).ExecuteReader()
                If Not rd.Read() Then Return -1
                doc.DocumentID = rd.GetInt32(0)
                doc.DocumentShopID = rd.GetInt32(1)
                doc.DocumentTypeName = rd.GetString(2)
                doc.DocumentNumber = rd.GetString(3)
                doc.DocumentStatus = rd.GetInt32(4)
                doc.DocumentDate = rd.GetDateTime(5)
                ' DueDate may be NULL. In that case the field keeps its previous value, which is
                ' the Date default on a new Document_Data.
                If Not rd.IsDBNull(6) Then doc.DueDate = rd.GetDateTime(6)
                doc.InvoiceRef = rd.GetString(7)
                doc.DocumentNote = rd.GetString(8)
                doc.InsertStaffID = rd.GetInt32(9)
                doc.UpdateStaffID = rd.GetInt32(10)
                doc.ApproveDocStaffID = rd.GetInt32(11)
                doc.CancelStaffID = rd.GetInt32(12)
                Return rd.GetInt32(13)
            End Using
        End Function

        Private Sub LoadLines(ByVal doc As Document_Data, ByVal stockRequestID As Integer, ByVal docData As StockCountAndRequestDocument_Data)
            ' The LEFT JOIN matches on both material and stock request, so a line whose material
            ' is not in that setting gets min and max 0.
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT d.MaterialID, m.MaterialCode, m.MaterialName, d.UnitID, u.UnitName, d.Amount, COALESCE(s.MinAmount, 0), COALESCE(s.MaxAmount, 0) " &
                    "FROM docdetail d JOIN material m ON m.MaterialID = d.MaterialID JOIN unit u ON u.UnitID = d.UnitID LEFT JOIN stockrequestmaterial s ON s.MaterialID = d.MaterialID AND s.StockRequestID = @p1 " &
                    "WHERE d.DocumentID = @p0 ORDER BY m.MaterialCode", doc.DocumentID, stockRequestID).ExecuteReader()
                While rd.Read()
                    doc.DocDetailList.Add(New DocDetail_Data With {.MaterialID = rd.GetInt32(0), .MaterialCode = rd.GetString(1), .MaterialName = rd.GetString(2), .UnitID = rd.GetInt32(3), .UnitName = rd.GetString(4), .Amount = rd.GetDecimal(5)})
                    If docData IsNot Nothing Then
                        docData.MaterialMinAmountList.Add(New MaterialAmount_Data With {.DisplayAmount = rd.GetDecimal(6)})
                        docData.MaterialMaxAmountList.Add(New MaterialAmount_Data With {.DisplayAmount = rd.GetDecimal(7)})
                    End If
                End While
            End Using
        End Sub

        'The header of the staff's newest Working document of that type in this inventory, else the new-document state.
        Public Function SearchWorkingDocumentForThisStaff(ByVal staffID As Integer, ByVal documentTypeID As Integer, ByRef foundDocument As Boolean, ByRef documentData As Document_Data, ByRef resultText As String) As Boolean
            ' MAX of no rows is NULL, so no match comes back as DBNull. The highest DocumentID
            ' counts as the newest. The staffID parameter is used, while the inventory comes from
            ' the field.
            Dim docID As Object = NewCommand(objCnn, "SELECT MAX(DocumentID) FROM document WHERE InsertStaffID = @p0 AND DocumentTypeID = @p1 AND ShopID = @p2 AND DocumentStatus = @p3",
                staffID, documentTypeID, invID, DocumentWorking).ExecuteScalar()
            ' The new-document state is an empty header with only the shop set; its status stays
            ' -1.
            documentData = New Document_Data With {.DocumentShopID = invID}
            foundDocument = Not IsDBNull(docID)
            ' The return value of LoadHeader is not checked. The method always returns True, and
            ' callers read foundDocument instead.
            If foundDocument Then LoadHeader(CInt(docID), invID, documentData)
            Return True
        End Function

        Public Function StockCountAndRequest_SaveDataIntoDB(ByVal docData As StockCountAndRequestDocument_Data, ByVal inventoryID As Integer, ByVal toInventoryID As Integer, ByVal documentDate As Date, ByVal note As String, ByVal dueDate As Date, ByVal invoiceNo As String, ByRef resultText As String) As Boolean
            ' Only the stock count document's in-memory status is checked; the request document is
            ' assumed to share it.
            If Not IsWorking(docData.StockCountDocumentData, resultText) Then Return False
            ' Both documents are updated in one statement. A dueDate equal to Nothing, the Date
            ' default, is stored as NULL; CObj makes both branches of If an Object.
            NewCommand(objCnn, "UPDATE document SET ShopID = @p0, ToShopID = @p1, DocumentDate = @p2, DocumentNote = @p3, DueDate = @p4, InvoiceRef = @p5, UpdateStaffID = @p6 WHERE DocumentID IN (@p7, @p8)",
                inventoryID, toInventoryID, documentDate, note, If(dueDate = Nothing, DBNull.Value, CObj(dueDate)), invoiceNo, staffID,
                docData.StockCountDocumentData.DocumentID, docData.RequestDocumentData.DocumentID).ExecuteNonQuery()
            ' The in-memory shop ids are kept in step with the database, because later header
            ' loads match on both id and shop.
            docData.StockCountDocumentData.DocumentShopID = inventoryID
            docData.RequestDocumentData.DocumentShopID = inventoryID
            Return True
        End Function

        ''' <summary>
        ''' index and unitID are not used; the line is found by materialID.
        ''' </summary>
        Public Function StockCountAndRequest_UpdateDocDetailForStockCount(ByVal docData As StockCountAndRequestDocument_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            Return UpdateDocDetail(docData.StockCountDocumentData, materialID, amount, resultText)
        End Function

        ''' <summary>
        ''' index and unitID are not used; the line is found by materialID.
        ''' </summary>
        Public Function StockCountAndRequest_UpdateDocDetailForRequest(ByVal docData As StockCountAndRequestDocument_Data, ByVal index As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByRef resultText As String) As Boolean
            Return UpdateDocDetail(docData.RequestDocumentData, materialID, amount, resultText)
        End Function

        'Sets the amount of the material's line; a material that has no line changes nothing.
        Private Function UpdateDocDetail(ByVal doc As Document_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByRef resultText As String) As Boolean
            If Not IsWorking(doc, resultText) Then Return False
            ' The database is written first, then every in-memory line with that material gets the
            ' same amount.
            NewCommand(objCnn, "UPDATE docdetail SET Amount = @p0 WHERE DocumentID = @p1 AND MaterialID = @p2", amount, doc.DocumentID, materialID).ExecuteNonQuery()
            For Each line As DocDetail_Data In doc.DocDetailList
                If line.MaterialID = materialID Then line.Amount = amount
            Next
            Return True
        End Function

        ''' <summary>
        ''' item is not used.
        ''' </summary>
        Public Function StockCountAndRequest_ImportMaterialTextFileToStockCountDocument(ByVal xList As List(Of ImportDocDetailFromTextFile_Data), ByVal docData As StockCountAndRequestDocument_Data, ByVal item As Integer(), ByRef resultText As String) As Boolean
            Return ImportMaterial(xList, docData.StockCountDocumentData, resultText)
        End Function

        ''' <summary>
        ''' item is not used.
        ''' </summary>
        Public Function StockCountAndRequest_ImportMaterialTextFileToRequestDocument(ByVal xList As List(Of ImportDocDetailFromTextFile_Data), ByVal docData As StockCountAndRequestDocument_Data, ByVal item As Integer(), ByRef resultText As String) As Boolean
            Return ImportMaterial(xList, docData.RequestDocumentData, resultText)
        End Function

        'Looks up each item's code and sets the amount of the found materials' lines; False when any code is not found (its MaterialID stays 0).
        Private Function ImportMaterial(ByVal xList As List(Of ImportDocDetailFromTextFile_Data), ByVal doc As Document_Data, ByRef resultText As String) As Boolean
            Dim allFound As Boolean = True
            For Each x As ImportDocDetailFromTextFile_Data In xList
                ' The code is trimmed before the lookup, so surrounding spaces in the imported
                ' file do not prevent a match.
                Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT MaterialID, MaterialName FROM material WHERE MaterialCode = @p0", Trim(x.MaterialCode)).ExecuteReader()
                    If rd.Read() Then
                        x.MaterialID = rd.GetInt32(0)
                        x.MaterialName = rd.GetString(1)
                    Else
                        allFound = False
                    End If
                End Using
                ' Found items are updated at once, so earlier items stay changed if a later update
                ' fails. For example, with A found, B unknown and C found, A and C are updated and
                ' the result is False with "Not found materials.". A document that is not Working
                ' stops the loop and returns IsWorking's message.
                If x.MaterialID > 0 AndAlso Not UpdateDocDetail(doc, x.MaterialID, x.Amount, resultText) Then Return False
            Next
            ' When every code is found, resultText is left as it was.
            If Not allFound Then resultText = "Not found materials."
            Return allFound
        End Function

        Public Function StockCountAndRequest_ApproveDocument(ByVal staffID As Integer, ByVal approveDate As Date, ByVal docData As StockCountAndRequestDocument_Data, ByRef resultText As String) As Boolean
            ' Sets status 2. The parameters @p0 to @p3 follow ChangeStatus's order: staff, date,
            ' stock count id, request id.
            Return ChangeStatus(docData, canApprove, "UPDATE document SET DocumentStatus = 2, ApproveStaffID = @p0, ApproveDate = @p1 WHERE DocumentID IN (@p2, @p3)", staffID, approveDate, resultText)
        End Function

        Public Function StockCountAndRequest_CancelDocument(ByVal staffID As Integer, ByVal docData As StockCountAndRequestDocument_Data, ByRef resultText As String) As Boolean
            ' Sets status 0, with the server's current time as the cancel date.
            Return ChangeStatus(docData, canCancel, "UPDATE document SET DocumentStatus = 0, CancelStaffID = @p0, CancelDate = @p1 WHERE DocumentID IN (@p2, @p3)", staffID, Now, resultText)
        End Function

        ''' <summary>
        ''' Checks the permission first, then that the stock count document is Working, then updates
        ''' both documents in one statement.
        ''' </summary>
        Private Function ChangeStatus(ByVal docData As StockCountAndRequestDocument_Data, ByVal staffMay As Boolean, ByVal sql As String, ByVal staffID As Integer, ByVal actionDate As Date, ByRef resultText As String) As Boolean
            If Not staffMay Then
                resultText = "This staff is not allowed to do this."
                Return False
            End If
            If Not IsWorking(docData.StockCountDocumentData, resultText) Then Return False
            ' The in-memory statuses are left as they were, so docData still shows Working until
            ' it is reloaded.
            NewCommand(objCnn, sql, staffID, actionDate, docData.StockCountDocumentData.DocumentID, docData.RequestDocumentData.DocumentID).ExecuteNonQuery()
            Return True
        End Function

        Private Function IsWorking(ByVal doc As Document_Data, ByRef resultText As String) As Boolean
            ' Any status other than 1 is refused, including the default -1 of a header that was
            ' never loaded.
            If doc.DocumentStatus = DocumentWorking Then Return True
            resultText = "Only a working document can be changed."
            Return False
        End Function

    End Class

End Namespace
