''' <summary>
''' Reports admin types whose keyed name starts with a given prefix and which are not referenced by
''' any package element. ValidateParameters requires the base property-file check to pass, then
''' takes the value of a PREFIX= parameter, matched as a case-insensitive substring, with the last
''' match winning. RunTask connects and runs AML read from a file beside the executable. It wraps
''' each result item as an AdminType and keeps those matching the prefix. It then fetches all
''' PackageElement items and removes every admin type whose config id equals an element_id. The
''' remaining admin types are reported as warnings, except relationship types.
''' </summary>
Public Class PackageChecker
    Inherits ArasDevTask

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "PackageChecker"
        End Get
    End Property

    Private _packagePrefix As String
    Private _containsValidPrefix As Boolean = False

    Private Const adminTypesQueryPath As String = "Aras\AML\Metadata export 11.0.xml"

    Public Overrides Function RunTask() As Boolean
        Me.ReportProgress("Starting: " & Me.Name)
        Me.ReportProgress("Connect to Aras")
        If Me.ArasConnection.Connect Then
            Me.ReportProgress("Connected")

            'Get all relevant Admin Types
            Dim amlFilePath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, adminTypesQueryPath)


            Dim amlQuery As String

            Using sr As IO.StreamReader = New IO.StreamReader(amlFilePath)
                amlQuery = sr.ReadToEnd
            End Using

            Debug.Print(amlQuery)
            Dim resultItem As Aras.IOM.Item = Me.ArasConnection.GetInnovator.applyAML(amlQuery)
            If resultItem.isError Then
                Me.ReportProgress(resultItem.ToString)
                Return False
            End If

            Dim position As Integer = 0
            Dim adminTypeList As New List(Of AdminType)
            Dim unmatchedAdminTypeList As New List(Of AdminType)
            Dim prefix As String = Me._packagePrefix.Trim
            Me.ReportProgress("Checking Admin Types with prefix: " & prefix)
            For Each node As System.Xml.XmlNode In resultItem.nodeList
                Dim item As Aras.IOM.Item = resultItem.getItemByIndex(position)
                Dim adminTypeItem As New AdminType(Me.ArasConnection.GetInnovator, item)
                If (adminTypeItem.GetKeyedName.StartsWith(prefix)) Then

                    adminTypeList.Add(adminTypeItem)
                    unmatchedAdminTypeList.Add(adminTypeItem)
                End If
                position += 1
            Next

            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("******** Admin Types ********")
            sb.AppendLine("Count: " & adminTypeList.Count)

            Me.ReportProgress("Count: " & adminTypeList.Count)

            For Each listedAdminType In adminTypeList
                Dim adminTypeString As String = listedAdminType.GetArasType & " - " & listedAdminType.GetKeyedName & " , " & listedAdminType.GetId & " , " & listedAdminType.GetConfigId
                sb.AppendLine(adminTypeString)
            Next

            sb.AppendLine()
            sb.AppendLine("***** Package Elements ******")
            'Get all Package Elements

            Dim packageElementsQuery As String = "<AML><Item action='get' type='PackageElement'  select='id,config_id,,source_id,element_id'></Item></AML>"
            Debug.Print(packageElementsQuery)
            Dim packageElementsResult As Aras.IOM.Item = Me.ArasConnection.GetInnovator.applyAML(packageElementsQuery)
            If packageElementsResult.isError Then
                Me.ReportProgress(packageElementsResult.ToString)
                Return False
            End If
            Dim matchCount As Integer = 0
            For Each packageElementNode As System.Xml.XmlNode In packageElementsResult.nodeList
                Dim elementConfigId As String = packageElementNode.SelectSingleNode("element_id").InnerText
                For Each matchedAdminType As AdminType In adminTypeList
                    If matchedAdminType.GetConfigId = elementConfigId Then
                        Dim packageName As String = packageElementNode.SelectSingleNode("config_id").Attributes("keyed_name").Value
                        sb.AppendLine("Package: " & packageName & " pakteterar -> " & matchedAdminType.GetConfigId)
                        matchCount += 1

                        unmatchedAdminTypeList.Remove(matchedAdminType)

                    End If
                Next

            Next

            Me.ReportProgress("Match count: " & matchCount)
            sb.AppendLine("Unmatched count: " & unmatchedAdminTypeList.Count)
            Me.ReportProgress("Unmatched count: " & unmatchedAdminTypeList.Count, Constants.MessageType.Warning)
            If unmatchedAdminTypeList.Count > 0 Then
                sb.AppendLine("Unmatched:")
                For Each unmatchedAdminType In unmatchedAdminTypeList
                    Dim unmatchedAdminTypeStringBuilder As New System.Text.StringBuilder

                    unmatchedAdminTypeStringBuilder.AppendLine(unmatchedAdminType.GetArasType & " - " & unmatchedAdminType.GetKeyedName & " , " & unmatchedAdminType.GetConfigId)
                    unmatchedAdminTypeStringBuilder.AppendLine("Modified: " & unmatchedAdminType.ModificationDate.ToString("yyyy-MM-dd HH:mm:ss"))
                    unmatchedAdminTypeStringBuilder.AppendLine("Is relationship: " & unmatchedAdminType.IsRelationShip)

                    If unmatchedAdminType.IsRelationShip Then


                    Else
                        Me.ReportProgress(unmatchedAdminTypeStringBuilder.ToString, Constants.MessageType.Warning)
                    End If


                Next
            End If

        Else
            Me.ReportProgress("Could not connect to Aras", Constants.MessageType.ErrorM)
            Return False
        End If
        Return True
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        If Not MyBase.ValidateParameters Then
            Return False
        End If

        Dim valid As Boolean = False

        For Each param In Me.Parameters

            If param.ToUpper.Contains("PREFIX=") Then
                Me._packagePrefix = param.Split("=")(1)
                Me._containsValidPrefix = True
            End If
        Next

        If Me._containsValidPrefix Then

            valid = True
        Else
            Me.ReportProgress("Prefix status: " & Me._containsValidPrefix)
            valid = False
        End If

        Return valid

    End Function

End Class
