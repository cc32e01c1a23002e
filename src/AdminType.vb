Imports System.Globalization
''' <summary>
''' One admin item (an ItemType, List, Method, ...) read from its result item.
''' </summary>
Public Class AdminType

    Private ReadOnly _item As Aras.IOM.Item

    ''' <summary>
    ''' Only the item is stored, and every accessor reads it again on each call.
    ''' </summary>
    Sub New(innovator As Aras.IOM.Innovator, item As Aras.IOM.Item)
        _item = item
    End Sub

    Public Function GetKeyedName() As String
        Return _item.getProperty("keyed_name")
    End Function

    Public Function GetId() As String
        Return _item.getAttribute("id")
    End Function

    Public Function GetConfigId() As String
        Return _item.getProperty("config_id")
    End Function

    Public Function GetArasType() As String
        Return _item.getAttribute("type")
    End Function

    ''' <summary>
    ''' Parsed on every read with the invariant culture; a missing modified_on gives Nothing from
    ''' getProperty, which Date.Parse rejects by throwing.
    ''' </summary>
    Public ReadOnly Property ModificationDate As Date
        Get
            Return Date.Parse(_item.getProperty("modified_on"), CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' True only for the exact text "1"; any other value, or a missing property, gives False.
    ''' </summary>
    Public ReadOnly Property IsRelationShip As Boolean
        Get
            Return _item.getProperty("is_relationship") = "1"
        End Get
    End Property

End Class
