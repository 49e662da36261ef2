Imports System.IO

Namespace AstroReports
    ''' <summary>
    ''' Builds a Match Making Report PDF from the user, one prospect, free-text notes and chart
    ''' images, and returns the temp-folder path that ReportsUtil.GenerateReport saves it to.
    ''' </summary>
    Public Class MatchMakingReport
        Private ReadOnly user, prospect As Object
        Private ReadOnly notes As String
        Private ReadOnly images As List(Of MemoryStream)

        Public Sub New(user As Object, prospect As Object, notes As String, images As List(Of MemoryStream))
            Me.user = user : Me.prospect = prospect : Me.notes = notes : Me.images = images
        End Sub

        Public Function GenerateReport() As String
            ' FirstRecord keeps only element 0 when prospect is a non-empty list, so one prospect
            ' prints as key/value rows. The notes add a trailing "Notes" section only when they
            ' are non-empty.
            Return ReportsUtil.GenerateReport("MatchMakingReport", "Match Making Report", user,
                {("Prospect", ReportsUtil.FirstRecord(prospect))}, images, notes)
        End Function
    End Class
End Namespace
