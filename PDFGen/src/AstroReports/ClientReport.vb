Namespace AstroReports
    ''' <summary>
    ''' Renders a Client Report PDF via ReportsUtil.GenerateReport, with the user's first record and
    ''' one "Client" section, and returns the saved file's temp-folder path.
    ''' </summary>
    Public Class ClientReport
        Private ReadOnly user, client As Object

        Public Sub New(user As Object, client As Object)
            Me.user = user : Me.client = client
        End Sub

        Public Function GenerateReport() As String
            Return ReportsUtil.GenerateReport("ClientReport", "Client Report", user, {("Client", client)})
        End Function
    End Class
End Namespace
