Namespace BackOfficeClass.Configuration

    Public Class DefaultText
    End Class

    Public Class CCategory
    End Class

    Public Class CPreferences

        ''' <summary>
        ''' Builds its own CDBUtil and uses the connection as given. An unknown PropertyID yields an
        ''' empty table.
        ''' </summary>
        Public Function PropertyInfo(ByVal PropertyID As Integer, ByVal objCnn As MySqlConnection) As DataTable
            Dim objDB As New POSMySQL.POSControl.CDBUtil
            Return objDB.List("SELECT * FROM Property WHERE PropertyID=@PropertyID", objCnn, New MySqlParameter("@PropertyID", PropertyID))
        End Function

        Public Function GetLangData(ByVal PageID As Integer, ByVal TypeID As Integer, ByVal ItemID As Integer, ByVal Request As System.Web.HttpRequest) As DataTable
            ' The empty file name makes GetLang fall back to Language02.xml. The LangText argument
            ' is Nothing here, so only the returned table carries the texts.
            Return GetLang("", Nothing, "", PageID, TypeID, ItemID, Request, Nothing)
        End Function

        ''' <summary>
        ''' Reads the entries of one page from the language file (Language02.xml when FileName is
        ''' empty) in the session's language, into LangText, and returns them.
        ''' </summary>
        Public Function GetLang(ByRef FileName As String, ByRef LangText As DataTable, ByVal PageName As String, ByVal PageID As Integer, ByVal TypeID As Integer, ByVal ItemID As Integer, ByVal Request As System.Web.HttpRequest, ByVal objCnn As MySqlConnection) As DataTable
            ' FileName is ByRef, so a caller's empty variable comes back holding Language02.xml.
            If FileName = "" Then
                FileName = "Language02.xml"
            End If
            Dim listOFLang As List(Of pRoMiSeLanguage.Language_Data)
            ' The language comes from the current session's LangID, so the same page reads
            ' different texts in different sessions. The file path is built under Resources in the
            ' application's physical folder.
            listOFLang = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(PageID, TypeID, ItemID, System.Web.HttpContext.Current.Session("LangID"), Request.PhysicalApplicationPath & "\Resources\" & FileName)
            ' A new table replaces whatever LangText held, and because the parameter is ByRef, the
            ' caller's variable ends up pointing at it.
            LangText = New DataTable
            LangText.Columns.Add("ItemID", GetType(Integer))
            LangText.Columns.Add("Lang", GetType(String))
            For Each langData As pRoMiSeLanguage.Language_Data In listOFLang
                LangText.Rows.Add(langData.ItemID, langData.Lang)
            Next
            Return LangText
        End Function

    End Class

End Namespace
