Imports System.IO

Namespace AstroReports
    ''' <summary>
    ''' Gathers the KP chart parts and chart images and renders them as one PDF through
    ''' ReportsUtil.GenerateReport, which returns the path of the file saved in the temp folder.
    ''' </summary>
    Public Class FullKPReport
        Private ReadOnly user, house, planet, antara, rp, prediction, personality, dasa, ant, sukshma As Object
        Private ReadOnly images As List(Of MemoryStream)

        Public Sub New(user As Object, house As Object, planet As Object, antara As Object, rp As Object, prediction As Object,
                       personality As Object, dasa As Object, ant As Object, sukshma As Object, images As List(Of MemoryStream))
            Me.user = user : Me.house = house : Me.planet = planet : Me.antara = antara : Me.rp = rp : Me.prediction = prediction
            Me.personality = personality : Me.dasa = dasa : Me.ant = ant : Me.sukshma = sukshma : Me.images = images
        End Sub

        Public Function GenerateReport() As String
            ' Sections print in this array's order, each drawn by the shape of its data: a list of
            ' records becomes a table, one record becomes key/value rows, and anything else
            ' becomes text. The antara field is headed "Antara Dasa" and ant is headed "Antara".
            ' Images follow all sections, each scaled to page width, and a Nothing list adds none.
            Return ReportsUtil.GenerateReport("FullKPReport", "Full KP Report", user,
                {("House cusps", house), ("Planets", planet), ("Antara Dasa", antara), ("Ruling planets", rp), ("Prediction", prediction),
                 ("Personality", personality), ("Dasa", dasa), ("Antara", ant), ("Sukshma", sukshma)}, images)
        End Function
    End Class
End Namespace
