Imports System.Globalization
Imports POSMySQL

Namespace ClsWebInventory

    ''' <summary>
    ''' Each Shop_Data returned here holds a shop row, with ShopID in ProductLevelID and ShopName in
    ''' ProductLevelName.
    ''' </summary>
    Public Class Shops

        ''' <summary>
        ''' Fills xInv with every shop ordered by ShopID. The role, objDB and errStr are not used.
        ''' </summary>
        Public Shared Sub InventoryDefault(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef xInv As List(Of Shop_Data), ByRef errStr As String)
            xInv = ShopList(objCnn, "SELECT ShopID, ShopName FROM shop ORDER BY ShopID")
        End Sub

        ''' <summary>
        ''' Reads every property row but keeps only two names, each parsed as an integer. A property
        ''' that is absent leaves its field at 0.
        ''' </summary>
        Public Shared Function GetPropertyValue(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As PropertyValue_Data
            Dim xData As New PropertyValue_Data
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT PropertyName, PropertyValue FROM property").ExecuteReader()
                While rd.Read()
                    Select Case rd.GetString(0)
                        Case "HasTemplateFeature" : xData.HasTemplateFeature = CInt(rd.GetString(1))
                        Case "PrintDefaultCystalOrPrintOtherCystal" : xData.PrintDefaultCystalOrPrintOtherCystal = CInt(rd.GetString(1))
                    End Select
                End While
            End Using
            Return xData
        End Function

        'The inventories that inventory invId may count for: all of them for HQ (1), else its own.
        Public Shared Function GetInventoryView(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal invId As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' The single parameter @p0 is bound once and used twice. invId 1 makes the first test
            ' true for every row, giving all shops; invId 4 gives only shop 4. The role is not
            ' used.
            Return ShopList(objCnn, "SELECT ShopID, ShopName FROM shop WHERE @p0 = 1 OR ShopID = @p0 ORDER BY ShopID", invId)
        End Function

        'The inventories that a request from fromInvID may go to: all the others.
        Public Shared Function GetToInventoryView(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal fromInvID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' For example, fromInvID 2 gives every shop except 2, ordered by ShopID. The role is
            ' not used.
            Return ShopList(objCnn, "SELECT ShopID, ShopName FROM shop WHERE ShopID <> @p0 ORDER BY ShopID", fromInvID)
        End Function

        Private Shared Function ShopList(ByVal objCnn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As List(Of Shop_Data)
            Dim xInv As New List(Of Shop_Data)
            Using rd As MySqlDataReader = NewCommand(objCnn, sql, values).ExecuteReader()
                While rd.Read()
                    xInv.Add(New Shop_Data With {.ProductLevelID = rd.GetInt32(0), .ProductLevelName = rd.GetString(1)})
                End While
            End Using
            Return xInv
        End Function

        ''' <summary>
        ''' Builds lists for date drop-downs. Each list starts with the item "-" with value -1,
        ''' which stands for no choice.
        ''' </summary>
        Public Class DropDownListDate

            'n years that hold the current one, after the "-" item of no date.
            Public Shared Function Year(ByVal langID As Integer, ByVal n As Integer) As List(Of DropDownListDate_Data)
                ' Counting starts at last year. n=3 gives last, current and next year, while n=1
                ' gives only last year. langID is not used.
                Return Items(Now.Year - 1, n, Function(y) CStr(y))
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' Values run from 1 to 12 with English month names, whatever langID is.
                Return Items(1, 12, Function(m) CultureInfo.GetCultureInfo("en-US").DateTimeFormat.GetMonthName(m))
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' Always 1 to 31, whatever the month; the list does not check that a day fits a
                ' month.
                Return Items(1, 31, Function(d) CStr(d))
            End Function

            ''' <summary>
            ''' The -1 placeholder comes first, then count values starting at first, each labelled
            ''' by text. count 0 gives the placeholder alone.
            ''' </summary>
            Private Shared Function Items(ByVal first As Integer, ByVal count As Integer, ByVal text As Func(Of Integer, String)) As List(Of DropDownListDate_Data)
                Dim xList As New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "-"}}
                For i As Integer = first To first + count - 1
                    xList.Add(New DropDownListDate_Data With {.Value = i, .Text = text(i)})
                Next
                Return xList
            End Function
        End Class

    End Class

    Public Class Documents

        ''' <summary>
        ''' All setting rows, ordered by StockRequestID. Index 0 is therefore the lowest id, and the
        ''' search page relies on that.
        ''' </summary>
        Public Shared Function GetDocumentStockCountRequestSetting(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As List(Of DocumentStockCountRequestSetting_Data)
            Dim xList As New List(Of DocumentStockCountRequestSetting_Data)
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT StockRequestID, StockDocumentTypeID, RequestDocumentTypeID FROM stockcountrequestsetting ORDER BY StockRequestID").ExecuteReader()
                While rd.Read()
                    xList.Add(New DocumentStockCountRequestSetting_Data With {.StockRequestID = rd.GetInt32(0), .StockDocumentTypeID = rd.GetInt32(1), .RequestDocumentTypeID = rd.GetInt32(2)})
                End While
            End Using
            Return xList
        End Function

        ''' <summary>
        ''' Fixed English texts whatever langID is. The values match DocumentStatus: 1 is the
        ''' module's DocumentWorking, approve writes 2 and cancel writes 0.
        ''' </summary>
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Return New List(Of ListItem_Data) From {
                New ListItem_Data With {.Value = 0, .Text = "Cancelled"},
                New ListItem_Data With {.Value = 1, .Text = "Working"},
                New ListItem_Data With {.Value = 2, .Text = "Approved"}}
        End Function

    End Class

    Public Class Staffs

        ''' <summary>
        ''' Returns True with sfData filled from the staff row. With no row it returns False, sets
        ''' eStr and leaves sfData untouched.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal objDB As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffId As Integer, ByRef sfData As Staff_Data, ByRef eStr As String) As Boolean
            Using rd As MySqlDataReader = NewCommand(objCnn, "SELECT StaffFirstName, StaffLastName, StaffRoleID, ShopID FROM staff WHERE StaffID = @p0", staffId).ExecuteReader()
                If Not rd.Read() Then
                    eStr = "Staff " & staffId & " not found."
                    Return False
                End If
                sfData = New Staff_Data With {.StaffFirstName = rd.GetString(0), .StaffLastName = rd.GetString(1), .StaffRoleID = rd.GetInt32(2), .ShopID = rd.GetInt32(3)}
            End Using
            Return True
        End Function

    End Class

End Namespace
