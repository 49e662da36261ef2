Imports System.IO

Namespace AstroReports
    ''' <summary>
    ''' Builds a Personality Report PDF via ReportsUtil.GenerateReport: the user's first record, a
    ''' "Personality" section, then the one image at page width. It returns the saved file's
    ''' temp-folder path.
    ''' </summary>
    Public Class PersonalityReport
        Private ReadOnly user, personality As Object
        Private ReadOnly image As MemoryStream

        Public Sub New(user As Object, personality As Object, image As MemoryStream)
            Me.user = user : Me.personality = personality : Me.image = image
        End Sub

        Public Function GenerateReport() As String
            Return ReportsUtil.GenerateReport("PersonalityReport", "Personality Report", user, {("Personality", personality)}, {image})
        End Function
    End Class
End Namespace
