''' <summary>
''' AML queries for admin items.
''' </summary>
Public Class AdminQueries

    Sub New(innovator As Aras.IOM.Innovator)
    End Sub

    ''' <summary>
    ''' Gets the ItemTypes with the properties that AdminType reads.
    ''' </summary>
    Public Function GetItemTypeTypeAML() As String
        Return "<AML><Item type='ItemType' action='get' select='id,config_id,keyed_name,modified_on,is_relationship'></Item></AML>"
    End Function

End Class
