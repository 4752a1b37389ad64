Namespace pRoMiSeLanguage

    Public Class Language_Data
        ''' <summary>
        ''' Taken from the entry's ItemID attribute.
        ''' </summary>
        Public ItemID As Integer
        ''' <summary>
        ''' The entry's inner text.
        ''' </summary>
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage

        ''' <summary>
        ''' The entries of one page, type and language of the language file, in file order.
        ''' ItemID -1 returns every entry.
        ''' </summary>
        Public Shared Function ListLangInfo(ByVal PageID As Integer, ByVal TypeID As Integer, ByVal ItemID As Integer, ByVal LangID As Integer, ByVal FilePath As String) As List(Of Language_Data)
            Dim listOFLang As New List(Of Language_Data)
            Dim xmlDoc As New System.Xml.XmlDocument
            ' The whole file is loaded and parsed again on every call.
            xmlDoc.Load(FilePath)
            ' Only Text elements directly under the root element are scanned.
            For Each xmlText As System.Xml.XmlElement In xmlDoc.DocumentElement.SelectNodes("Text")
                ' Each attribute's text is converted to a number for these comparisons. And does
                ' not short-circuit, so all three attributes are read for every entry.
                If xmlText.GetAttribute("PageID") = PageID And xmlText.GetAttribute("TypeID") = TypeID And xmlText.GetAttribute("LangID") = LangID Then
                    ' With ItemID -1 every entry of the page, type and language is kept. Or still
                    ' reads the ItemID attribute in that case.
                    If ItemID = -1 Or xmlText.GetAttribute("ItemID") = ItemID Then
                        Dim langData As New Language_Data
                        ' The attribute text is converted to Integer when assigned.
                        langData.ItemID = xmlText.GetAttribute("ItemID")
                        langData.Lang = xmlText.InnerText
                        listOFLang.Add(langData)
                    End If
                End If
            Next
            Return listOFLang
        End Function

    End Class

End Namespace
