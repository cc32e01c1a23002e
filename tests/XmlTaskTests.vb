Imports Xunit
Public Class XmlTaskTests

    ''' <summary>
    ''' Each test instance gets its own temporary input file, whose second part is Wheel.
    ''' </summary>
    Private ReadOnly _input As String = TempFile("a.xml", "<parts><part no='1'>Frame</part><part no='2'>Wheel</part></parts>")

    <Fact>
    Public Sub TransformerReportsTheTransformedXml()
        ' The template matches the root parts element and writes the text of the second part
        ' inside a names element.
        Dim xsl As String = TempFile("b.xsl", "<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'>" &
            "<xsl:template match='/parts'><names><xsl:value-of select='part[2]'/></names></xsl:template></xsl:stylesheet>")
        Dim messages As New List(Of String)
        Assert.True(Run(messages, "XmlTransformer", "input=" & _input, "xsl=" & xsl))
        ' The second message holds the output. That output starts with an XML declaration, so only
        ' its end is compared.
        Assert.EndsWith("?><names>Wheel</names>", messages(1))
    End Sub

    <Fact>
    Public Sub TransformerWithoutXslFailsValidation()
        Dim messages As New List(Of String)
        ' A nonexistent xsl file counts as not provided. The single message shows that the input
        ' check passed.
        Assert.False(Run(messages, "XmlTransformer", "input=" & _input, "xsl=missing.xsl"))
        Assert.Equal({"xsl=xsl_filepath parameter must be provided"}, messages)
    End Sub

    <Fact>
    Public Sub ValidatorReportsEachSchemaError()
        ' The schema allows a parts root holding one or more part elements, each with string
        ' content and an optional integer attribute no.
        Dim xsd As String = TempFile("b.xsd", "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema'><xs:element name='parts'><xs:complexType><xs:sequence>" &
            "<xs:element name='part' maxOccurs='unbounded'><xs:complexType><xs:simpleContent><xs:extension base='xs:string'>" &
            "<xs:attribute name='no' type='xs:int'/></xs:extension></xs:simpleContent></xs:complexType></xs:element>" &
            "</xs:sequence></xs:complexType></xs:element></xs:schema>")
        Dim messages As New List(Of String)
        Assert.True(Run(messages, "XmlValidator", "input=" & _input, "xsd=" & xsd))
        ' A valid document produces no messages at all.
        Assert.Empty(messages)

        ' This document holds two schema errors, a non-integer no and an undeclared item element,
        ' and each must give exactly one message.
        Dim invalid As String = TempFile("bad.xml", "<parts><part no='x'/><item/></parts>")
        Assert.False(Run(messages, "XmlValidator", "input=" & invalid, "xsd=" & xsd))
        Assert.Equal(2, messages.Count)
    End Sub

End Class
