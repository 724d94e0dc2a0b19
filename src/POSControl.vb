Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    Public Class CDBUtil
        ' An open connection from the connection string "POS" of web.config.
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ' Runs a query into a DataTable; the values fill the parameters @p0, @p1, ...
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(Command(sql, cnn, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ' Runs a statement; the values fill the parameters @p0, @p1, ...
        Public Function Execute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As Integer
            Return Command(sql, cnn, values).ExecuteNonQuery()
        End Function

        Private Function Command(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Class

    Public Class FormatClass
        Public CurrencyFormat As String = "#,##0.00"
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        ' Fills the number formats from the digits set in the property row.
        Public Sub FormatParam(ByVal format As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            Dim dt As DataTable = New CDBUtil().List("SELECT CurrencyDigit, QtyDigit FROM property", cnn)
            If dt.Rows.Count > 0 Then
                format.CurrencyFormat = DigitFormat(CInt(dt.Rows(0)("CurrencyDigit")))
                format.MaterialQtyFormat = DigitFormat(CInt(dt.Rows(0)("QtyDigit")))
            End If
        End Sub

        Private Function DigitFormat(ByVal digits As Integer) As String
            If digits <= 0 Then Return "#,##0"
            Return "#,##0." & New String("0"c, digits)
        End Function
    End Class

End Namespace
