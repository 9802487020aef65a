''' <summary>
''' Mostra un errore con messaggio e stack trace.
''' </summary>
Public Class RF_Errore

    Public Sub New()
    End Sub

    Public Sub New(ByVal ex As Exception)
        Show(ex)
    End Sub

    Public Sub Show(ByVal ex As Exception)
        MessageBox.Show("Errore." & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & ex.StackTrace & Environment.NewLine, My.Application.Info.AssemblyName & " - errore.", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
