' Loads XML files into XmlDocument objects and catches any failure. OpenXMLDoc keeps the document
' in a field, and CloseXMLDoc releases it; OpenXMLDoc2 returns a separate document to the caller,
' or Nothing on failure.
Imports System.Xml
Public Class clsXML
    Private xmlDoc As XmlDocument
    Private xmlNodes As XmlNodeList
    Private xmlNode As XmlNode
    Private childNodes As XmlNodeList
    Private childNode As XmlNode
    Private attrCol As XmlAttributeCollection
    Private attrItem As XmlAttribute

    Private IsXmlDocOpen As Boolean
    Public Sub New()
        xmlDoc = New XmlDocument()
        IsXmlDocOpen = False
    End Sub
    Public Function OpenXMLDoc(ByVal xmlDocName As String) As Boolean
        Try
            ' Exit Function inside Try still runs the Finally, so when the flag is set, the result
            ' is True if a document is held, and no file is loaded.
            If IsXmlDocOpen Then Exit Function
            xmlDoc = New XmlDocument()
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' file.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xmlDocName)
        Catch ex As Exception
            xmlDoc = Nothing
        Finally
            OpenXMLDoc = Not xmlDoc Is Nothing
        End Try
    End Function
    Public Function OpenXMLDoc2(ByVal xmlDocName As String) As XmlDocument
        Try
            OpenXMLDoc2 = New XmlDocument()
            OpenXMLDoc2.XmlResolver = Nothing
            OpenXMLDoc2.Load(xmlDocName)
        Catch ex As Exception
            OpenXMLDoc2 = Nothing
        End Try
    End Function
    Public Function CloseXMLDoc() As Boolean
        Try
            xmlDoc = Nothing
            IsXmlDocOpen = False
            CloseXMLDoc = True  ' success
        Catch ex As Exception
        End Try
    End Function
End Class
