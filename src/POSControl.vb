Namespace POSMySQL.POSControl

    Public Class CDBUtil

        ''' <summary>
        ''' Opens the connection named POS in web.config and returns it open.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            ' Reads the POS entry of the configured connection strings. The connection is handed
            ' back open, and closing it is up to the caller.
            Dim objCnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        Public Function List(ByVal SQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray Params() As MySqlParameter) As DataTable
            Dim dtTable As New DataTable
            Dim objCmd As New MySqlCommand(SQL, objCnn)
            ' With no Params the array is empty, and the query runs with no parameters.
            objCmd.Parameters.AddRange(Params)
            Dim objAdapter As New MySqlDataAdapter(objCmd)
            ' Fill opens a closed connection only for this query and closes it again. It leaves an
            ' already open connection open.
            objAdapter.Fill(dtTable)
            Return dtTable
        End Function

        Public Function sqlExecute(ByVal SQL As String, ByVal objCnn As MySqlConnection, ByVal objTran As MySqlTransaction, ByVal ParamArray Params() As MySqlParameter) As Integer
            ' The command joins objTran, which must belong to objCnn. The result is the number of
            ' affected rows.
            Dim objCmd As New MySqlCommand(SQL, objCnn, objTran)
            objCmd.Parameters.AddRange(Params)
            Return objCmd.ExecuteNonQuery()
        End Function

    End Class

    Public Class UtilityFunction

        Public Function GetCultureByLangID(ByVal LangID As Integer, ByVal objCnn As MySqlConnection) As String
            Dim objDB As New CDBUtil
            Dim rs As DataTable = objDB.List("SELECT CultureName FROM Language WHERE LangID=@LangID", objCnn, New MySqlParameter("@LangID", LangID))
            ' An unknown LangID gives an empty culture name rather than an error. If several rows
            ' match, only the first is read.
            If rs.Rows.Count = 0 Then
                Return ""
            End If
            Return rs.Rows(0)("CultureName").ToString
        End Function

    End Class

End Namespace

Namespace POSMySQL.GlobalFunctions

    Public Class FormatText
    End Class

    Public Class MyDateTime
    End Class

End Namespace
