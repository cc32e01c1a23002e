Imports System.Globalization
Imports System.IO
Imports System.Xml
' Stand-in for the Aras Innovator server and its IOM client library (see the README): the
' server's items are the <Item type="..." id="..."> children of the store file's root, their
' properties child elements. It serves the action get, with the conditions eq, gt and lt.
Public Class HttpServerConnection

    Private ReadOnly _storeFile As String
    Private ReadOnly _user As String
    Private ReadOnly _password As String

    ''' <summary>
    ''' Nothing until a login succeeds.
    ''' </summary>
    Private _store As XmlDocument

    Friend Sub New(url As String, database As String, user As String, password As String)
        _storeFile = Path.Combine(url, database & ".xml")
        _user = user
        _password = password
    End Sub

    Public Function Login() As Item
        _store = Nothing
        Dim store As New XmlDocument()
        Try
            store.Load(_storeFile)
        Catch ex As Exception
            Return Item.NewError("Could not open database " & _storeFile & ": " & ex.Message)
        End Try

        For Each storeItem As XmlElement In store.DocumentElement.SelectNodes("Item[@type='User']")
            Dim user As New Item(storeItem)
            If user.getProperty("login_name") = _user AndAlso user.getProperty("password") = _password Then
                _store = store
                Return user
            End If
        Next
        Return Item.NewError("Authentication failed for " & _user)
    End Function

    ''' <summary>
    ''' All matches of every Item of the AML come back as one collection.
    ''' </summary>
    Friend Function Apply(aml As String) As Item
        If _store Is Nothing Then
            Return Item.NewError("Not logged in")
        End If
        Try
            Dim query As New XmlDocument()
            query.LoadXml(aml)
            Dim result As New XmlDocument()
            result.AppendChild(result.CreateElement("Result"))

            For Each queryItem As XmlElement In query.SelectNodes("//Item[not(ancestor::Item)]")
                If queryItem.GetAttribute("action") <> "get" Then
                    Return Item.NewError("Action not supported: " & queryItem.GetAttribute("action"))
                End If
                For Each storeItem As XmlElement In _store.DocumentElement.SelectNodes("Item")
                    If storeItem.GetAttribute("type") = queryItem.GetAttribute("type") AndAlso Matches(storeItem, queryItem) Then
                        Dim found As XmlElement = result.ImportNode(storeItem, True)
                        KeepSelected(found, queryItem.GetAttribute("select"))
                        result.DocumentElement.AppendChild(found)
                    End If
                Next
            Next
            Return New Item(result.DocumentElement)
        Catch ex As Exception
            Return Item.NewError(ex.Message)
        End Try
    End Function

    Private Shared Function Matches(storeItem As XmlElement, queryItem As XmlElement) As Boolean
        For Each condition As XmlElement In queryItem.SelectNodes("*")
            Dim stored As XmlElement = storeItem(condition.Name)
            If stored Is Nothing OrElse Not Meets(stored.InnerText, condition) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' gt and lt compare as dates when both sides are dates, else as text.
    ''' </summary>
    Private Shared Function Meets(value As String, condition As XmlElement) As Boolean
        Dim wanted As String = condition.InnerText
        Dim valueDate, wantedDate As Date
        Dim order As Integer
        If Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, valueDate) AndAlso
            Date.TryParse(wanted, CultureInfo.InvariantCulture, DateTimeStyles.None, wantedDate) Then
            order = valueDate.CompareTo(wantedDate)
        Else
            order = String.CompareOrdinal(value, wanted)
        End If

        Select Case condition.GetAttribute("condition")
            Case "", "eq"
                Return value = wanted
            Case "gt"
                Return order > 0
            Case "lt"
                Return order < 0
            Case Else
                Throw New NotSupportedException("Condition not supported: " & condition.GetAttribute("condition"))
        End Select
    End Function

    ''' <summary>
    ''' An empty select list keeps every property.
    ''' </summary>
    Private Shared Sub KeepSelected(found As XmlElement, selectList As String)
        Dim names As List(Of String) = selectList.Split(","c).Select(Function(n) n.Trim).Where(Function(n) n <> String.Empty).ToList
        If names.Count = 0 Then
            Return
        End If
        For Each prop As XmlElement In found.SelectNodes("*").Cast(Of XmlElement).ToList
            If Not names.Contains(prop.Name) Then
                found.RemoveChild(prop)
            End If
        Next
    End Sub

End Class
