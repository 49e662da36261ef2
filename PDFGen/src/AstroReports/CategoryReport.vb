Namespace AstroReports
    ''' <summary>
    ''' Builds a Category Report PDF through ReportsUtil.GenerateReport, with the user's first
    ''' record and then one "Category" section, and returns the path of the file saved in the temp
    ''' folder.
    ''' </summary>
    Public Class CategoryReport
        Private ReadOnly user, category As Object

        Public Sub New(user As Object, category As Object)
            Me.user = user : Me.category = category
        End Sub

        Public Function GenerateReport() As String
            Return ReportsUtil.GenerateReport("CategoryReport", "Category Report", user, {("Category", category)})
        End Function
    End Class
End Namespace
