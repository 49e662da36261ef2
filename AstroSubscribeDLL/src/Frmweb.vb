''' <summary>
''' Form that, once closed, runs the base close handling and then disposes itself.
''' </summary>
Public Class Frmweb

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        MyBase.Dispose()
    End Sub


End Class
