''' <summary>
''' Helps build XML: each new element is created from the given document and appended under a
''' parent, either holding text or returned so more nodes can nest under it. A further helper
''' rewrites strings character by character.
''' </summary>
Public Module modxml

    Public Sub createXMLInnerTextNode(ByRef doc As System.Xml.XmlDocument, ByRef parentnode As Xml.XmlNode, ByVal name As String, ByVal data As String)
        Dim tempnode As System.Xml.XmlElement
        tempnode = doc.CreateElement(name)
        ' InnerText stores data as plain text, so markup characters in it are escaped rather than
        ' parsed.
        tempnode.InnerText = data
        parentnode.AppendChild(tempnode)
    End Sub

    Public Function createXMLNewNode(ByRef doc As System.Xml.XmlDocument, ByRef parentnode As Xml.XmlNode, ByVal name As String) As Xml.XmlNode
        Dim tempnode As System.Xml.XmlElement
        tempnode = doc.CreateElement(name)
        parentnode.AppendChild(tempnode)
        Return tempnode
    End Function

    ''' <summary>
    ''' Replaces each degree sign with an apostrophe and keeps every other character, so "12°" gives
    ''' "12'". Empty input returns an empty string.
    ''' </summary>
    Public Function formatstringforXML(ByVal source As String) As String
        Dim tempstr As String = ""
        If Not source = "" Then
            For i As Integer = 0 To source.Length - 1
                If source.Substring(i, 1) = "°" Then
                    tempstr &= "'"
                Else
                    tempstr &= source.Substring(i, 1)
                End If
            Next
        End If
        Return tempstr
    End Function

End Module
