Namespace POSMySQL

    ''' <summary>
    ''' ShopList maps ShopID to ProductLevelID and ShopName to ProductLevelName.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    ''' <summary>
    ''' Filled by GetPropertyValue; a field stays 0 when its property row is absent.
    ''' </summary>
    Public Class PropertyValue_Data
        Public HasTemplateFeature As Integer
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    ''' <summary>
    ''' One row of the stock count request setting, pairing the stock count document type with the
    ''' request order document type.
    ''' </summary>
    Public Class DocumentStockCountRequestSetting_Data
        Public StockRequestID As Integer
        Public StockDocumentTypeID As Integer
        Public RequestDocumentTypeID As Integer
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    ''' <summary>
    ''' Value -1 is the "-" item of no date; other values are the year, month or day number.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
        Public StaffRoleID As Integer
        Public ShopID As Integer
    End Class

    Friend Module Commands
        'A command whose values are taken as the parameters @p0, @p1, ... in their order.
        Friend Function NewCommand(ByVal objCnn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As MySqlCommand
            ' Parameter names follow position, so values(0) becomes @p0. The SQL may use one name
            ' more than once, and with no values no parameters are added.
            Dim cmd As New MySqlCommand(sql, objCnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Module

End Namespace
