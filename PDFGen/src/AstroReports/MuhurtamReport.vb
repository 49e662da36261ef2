Namespace AstroReports
    ''' <summary>
    ''' Renders a Muhurtha Report PDF for a named event via ReportsUtil.GenerateReport and returns
    ''' the saved file's path.
    ''' </summary>
    Public Class MuhurtamReport
        Private ReadOnly user, muhurtha As Object
        Private ReadOnly eventName As String

        Public Sub New(user As Object, muhurtha As Object, eventName As String)
            Me.user = user : Me.muhurtha = muhurtha : Me.eventName = eventName
        End Sub

        Public Function GenerateReport() As String
            ' The file-name prefix is "MuhurthaReport". A Nothing eventName concatenates as empty,
            ' leaving the title "Muhurtha Report: ".
            Return ReportsUtil.GenerateReport("MuhurthaReport", "Muhurtha Report: " & eventName, user, {("Muhurtha", muhurtha)})
        End Function
    End Class
End Namespace
