Imports System.IO

Namespace AstroReports
    ''' <summary>
    ''' One-page chart report, also used for the annual horoscope.
    ''' </summary>
    Public Class OnePageReport
        ''' <summary>
        ''' Holds four chart parts and one chart image, and renders them through
        ''' ReportsUtil.GenerateReport into a PDF saved in the temp folder, whose path
        ''' GenerateReport returns.
        ''' </summary>
        Private ReadOnly user, house, planet, antara, rp As Object
        Private ReadOnly image As MemoryStream

        Public Sub New(user As Object, house As Object, planet As Object, antara As Object, rp As Object, image As MemoryStream)
            Me.user = user : Me.house = house : Me.planet = planet : Me.antara = antara : Me.rp = rp : Me.image = image
        End Sub

        Public Function GenerateReport() As String
            ' The single image is wrapped in a one-element array, so it prints after all four
            ' sections, loaded under the name chart1 and scaled to page width.
            Return ReportsUtil.GenerateReport("OnePageReport", "One Page Report", user,
                {("House cusps", house), ("Planets", planet), ("Antara Dasa", antara), ("Ruling planets", rp)}, {image})
        End Function
    End Class
End Namespace
