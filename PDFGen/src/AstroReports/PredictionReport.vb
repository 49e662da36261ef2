Imports System.IO

Namespace AstroReports
    ''' <summary>
    ''' Renders the chart parts plus a prediction and one chart image into a Prediction Report PDF
    ''' through ReportsUtil.GenerateReport, returning the saved path.
    ''' </summary>
    Public Class PredictionReport
        Private ReadOnly user, house, planet, antara, rp, prediction As Object
        Private ReadOnly image As MemoryStream

        Public Sub New(user As Object, house As Object, planet As Object, antara As Object, rp As Object, prediction As Object, image As MemoryStream)
            Me.user = user : Me.house = house : Me.planet = planet : Me.antara = antara : Me.rp = rp : Me.prediction = prediction : Me.image = image
        End Sub

        Public Function GenerateReport() As String
            ' The sections print in array order, with the prediction last. The lone image, wrapped
            ' in a one-element array, then follows at page width.
            Return ReportsUtil.GenerateReport("PredictionReport", "Prediction Report", user,
                {("House cusps", house), ("Planets", planet), ("Antara Dasa", antara), ("Ruling planets", rp), ("Prediction", prediction)}, {image})
        End Function
    End Class
End Namespace
