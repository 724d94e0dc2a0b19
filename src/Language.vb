Imports System.Xml

Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage
        ' The texts of one section of a page in one language, in file order; itemIndex -1 gives them all.
        ' The file holds <Page ID><Section ID><Item><Text LangID>...</Text></Item>.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal itemIndex As Integer, ByVal langID As Integer, ByVal path As String) As List(Of Language_Data)
            Dim result As New List(Of Language_Data)
            Dim doc As New XmlDocument
            doc.Load(path)
            Dim items As XmlNodeList = doc.SelectNodes("/Language/Page[@ID='" & pageID & "']/Section[@ID='" & sectionID & "']/Item")
            For i = 0 To items.Count - 1
                If itemIndex = -1 Or itemIndex = i Then
                    Dim text As XmlNode = items(i).SelectSingleNode("Text[@LangID='" & langID & "']")
                    Dim data As New Language_Data
                    If text IsNot Nothing Then data.Lang = text.InnerText
                    result.Add(data)
                End If
            Next
            Return result
        End Function
    End Class

End Namespace
