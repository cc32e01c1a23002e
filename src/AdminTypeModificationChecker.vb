Imports System.Globalization
''' <summary>
''' Reports the ItemTypes modified on or after the DATE= parameter.
''' </summary>
Public Class AdminTypeModificationChecker
    Inherits ArasDevTask

    Public Overrides ReadOnly Property Name As String
        Get
            Return "AdminTypeModifications"
        End Get
    End Property

    ''' <summary>
    ''' Gets the ItemTypes with the properties that AdminType reads.
    ''' </summary>
    Private Const ItemTypesQuery As String = "<AML><Item type='ItemType' action='get' select='id,config_id,keyed_name,modified_on,is_relationship'></Item></AML>"

    ''' <summary>
    ''' ValidateParameters sets this from DATE=, so it must run before RunTask. Only a date is
    ''' parsed, so the value is that day's midnight.
    ''' </summary>
    Private _modifiedSince As Date

    Public Overrides Function RunTask() As Boolean
        If Not Me.ArasConnection.Connect Then
            Me.ReportProgress("Could not connect to Aras", Constants.MessageType.ErrorM)
            Return False
        End If

        ' The query selects only the properties AdminType reads, so each result item carries just
        ' those plus its id and type attributes.
        Dim result As Aras.IOM.Item = Me.Innovator.applyAML(ItemTypesQuery)
        If result.isError Then
            Me.ReportProgress(result.getErrorString, Constants.MessageType.ErrorM)
            Return False
        End If

        Dim count As Integer = 0
        ' For a collection, getItemCount counts its Item children; an empty result reports only
        ' "Count: 0".
        For index As Integer = 0 To result.getItemCount - 1
            Dim adminTypeItem As New AdminType(Me.Innovator, result.getItemByIndex(index))
            ' The comparison is inclusive and the cutoff is midnight, so an item modified at 09:30
            ' on the given day is reported.
            If adminTypeItem.ModificationDate >= Me._modifiedSince Then
                Me.ReportProgress(adminTypeItem.GetArasType & " - " & adminTypeItem.GetKeyedName & " , " & adminTypeItem.ModificationDate.ToString("yyyy-MM-dd HH:mm:ss"))
                count += 1
            End If
        Next
        Me.ReportProgress("Count: " & count)

        Return True
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        ' The base result is kept, but DATE is still checked, so both errors can be reported in
        ' one run.
        Dim validParams As Boolean = MyBase.ValidateParameters()
        Dim validDate As Boolean = False

        For Each param In Me.Parameters
            ' The prefix matches in any case. If DATE= appears more than once, the last one sets
            ' both the date and validity.
            If param.ToUpper.StartsWith("DATE=") Then
                ' The text after the first "=" must be exactly yyyy-MM-dd: "abc", an empty value
                ' or a single-digit month fails. On failure, TryParseExact sets _modifiedSince to
                ' Date.MinValue.
                validDate = Date.TryParseExact(param.Split("=")(1), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, Me._modifiedSince)
            End If
        Next

        If Not validDate Then
            Me.ReportProgress("DATE=yyyy-MM-dd parameter must be provided", Constants.MessageType.ErrorM)
        End If

        ' Both checks run before this, so one call can report both a base error and a DATE error.
        Return validParams AndAlso validDate
    End Function

End Class
