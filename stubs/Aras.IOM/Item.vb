Imports System.Xml
' Stand-in for the Aras Innovator server and its IOM client library (see the README): an item is
' one <Item> element, a <Result> collection of them, or a <Fault> that tells of an error.
Public Class Item

    Private ReadOnly _node As XmlElement

    Friend Sub New(node As XmlElement)
        _node = node
    End Sub

    Friend Shared Function NewError(message As String) As Item
        Dim doc As New XmlDocument()
        doc.AppendChild(doc.CreateElement("Fault")).InnerText = message
        Return New Item(doc.DocumentElement)
    End Function

    Public Function isError() As Boolean
        Return _node.Name = "Fault"
    End Function

    Public Function getErrorString() As String
        Return If(Me.isError, _node.InnerText, String.Empty)
    End Function

    Public Function isCollection() As Boolean
        Return _node.Name = "Result"
    End Function

    ''' <summary>
    ''' A single item lists itself; a collection its items; an error none.
    ''' </summary>
    Public Function nodeList() As XmlNodeList
        Return _node.SelectNodes(If(_node.Name = "Item", ".", "Item"))
    End Function

    Public Function getItemCount() As Integer
        Return Me.nodeList.Count
    End Function

    Public Function getItemByIndex(index As Integer) As Item
        Return New Item(CType(Me.nodeList(index), XmlElement))
    End Function

    Public Function getProperty(name As String) As String
        Dim prop As XmlElement = _node(name)
        Return If(prop Is Nothing, Nothing, prop.InnerText)
    End Function

    Public Function getAttribute(name As String) As String
        Return _node.GetAttribute(name)
    End Function

    Public Overrides Function ToString() As String
        Return _node.OuterXml
    End Function

End Class
