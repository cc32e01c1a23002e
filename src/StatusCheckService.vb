''' <summary>
''' Polls Aras for Parts modified today and reports their count repeatedly until the process is
''' stopped. RunTask first reads an INTERVAL= parameter in minutes, accepted only when numeric, and
''' converts it to milliseconds: for example, 5 becomes 5*60*1000 = 300000. Without that parameter
''' the default is 600000 ms, which is ten minutes. After a single Connect, each cycle prints the
''' time and builds AML with modified_on after today's date and before the current moment. It sends
''' that AML through Innovator and then sleeps. The loop has no exit condition, so RunTask does not
''' return once connected.
''' </summary>
Public Class StatusCheckService
    Inherits ArasDevTask

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "StatusCheckService"
        End Get
    End Property
    Private IntervalTime As Integer = 600000


    Public Overrides Function RunTask() As Boolean
        'Do the connect
        Me.ReportProgress("Connect to Aras")


        Me.GetIntervalTime()
        Me.ReportProgress("Sleeptime (ms): " & Me.IntervalTime)

        If Me.ArasConnection.Connect Then
            'Start the infinite loop that checks status.
            Do
                Me.ReportProgress(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))

                'Do the query and check
                Dim getModifiedTodayResult As Aras.IOM.Item = Me.GetPartNumbersModifiedToday()

                Me.ReportProgress("Parts modfied today: " & getModifiedTodayResult.getItemCount)
                'Sleep for a while
                System.Threading.Thread.Sleep(IntervalTime)
            Loop
        Else
            Me.ReportProgress("Could not connect to Aras", Constants.MessageType.ErrorM)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Get the interval time from the parameter, keep the default when no parameter is given.
    ''' </summary>
    Private Function GetIntervalTime() As Integer
        Dim sleeptime = IntervalTime

        For Each param In Me.Parameters
            If param.ToUpper.StartsWith("INTERVAL=") Then
                Dim minutes As String = param.Split("=")(1)
                If (IsNumeric(minutes)) Then
                    'Minutes
                    sleeptime = CInt(minutes)
                    sleeptime = sleeptime * 60 * 1000

                End If
            End If
        Next

        Me.IntervalTime = sleeptime
        Return Me.IntervalTime
    End Function

    Private Function GetPartNumbersModifiedToday() As Aras.IOM.Item
        Dim todayDateString As String = DateTime.Now.ToString("yyyy-MM-dd")
        Dim nowString As String = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")


        Dim aml As String = Me.ModifiedPartsBetweenQuery
        aml = String.Format(aml, todayDateString, nowString)

        Return Me.Innovator.applyAML(aml)

    End Function


    Private Function ModifiedPartsBetweenQuery() As String
        Dim sb As New Text.StringBuilder
        sb.Append("<AML>")
        sb.Append("<Item action='get' type='Part' select='item_number,modified_on'>")
        sb.Append("<modified_on condition='gt'>{0}</modified_on>")
        sb.Append("<modified_on condition='lt'>{1}</modified_on>")
        sb.Append("</Item></AML>")
        Return sb.ToString
    End Function

End Class
