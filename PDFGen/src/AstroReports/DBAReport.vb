Namespace AstroReports
    ''' <summary>
    ''' Produces the Dasa Bhukti Antara Report PDF: ReportsUtil.GenerateReport prints the user's
    ''' first record, then the Dasa, Antara Dasa and Sukshma sections in that order, and returns the
    ''' saved PDF's path.
    ''' </summary>
    Public Class DBAReport
        Private ReadOnly user, dasa, antara, sukshma As Object

        Public Sub New(user As Object, dasa As Object, antara As Object, sukshma As Object)
            Me.user = user : Me.dasa = dasa : Me.antara = antara : Me.sukshma = sukshma
        End Sub

        Public Function GenerateReport() As String
            Return ReportsUtil.GenerateReport("DBAReport", "Dasa Bhukti Antara Report", user,
                {("Dasa", dasa), ("Antara Dasa", antara), ("Sukshma", sukshma)})
        End Function
    End Class
End Namespace
