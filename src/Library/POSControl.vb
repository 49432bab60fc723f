Imports POSMySQL

Namespace POSControl

    Public Class CDBUtil
        ''' <summary>
        ''' Opens a connection from the "POS" connection string. The caller owns the open connection
        ''' and closes it, as the pages do with Using.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(Configuration.WebConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function
    End Class

    Public Class FormatClass
        ''' <summary>
        ''' Kept when the property table has no MaterialQtyFormat row.
        ''' </summary>
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal objCnn As MySqlConnection)
            ' ExecuteScalar gives Nothing when no row matches, so the default stays. langID is not
            ' used.
            Dim qtyFormat As Object = NewCommand(objCnn, "SELECT PropertyValue FROM property WHERE PropertyName = 'MaterialQtyFormat'").ExecuteScalar()
            If qtyFormat IsNot Nothing Then formatObject.MaterialQtyFormat = CStr(qtyFormat)
        End Sub
    End Class

End Namespace
