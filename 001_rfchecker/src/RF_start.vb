''' <summary>
''' Shows an Inizia dialog modally, passing it the arguments, and discards any exception that is
''' raised.
''' </summary>
Public Class RF_start
    Public Sub avvia(ByVal argomenti As ObjectModel.ReadOnlyCollection(Of String))
        Try
            Dim formAvvia As New Inizia
            formAvvia.argomenti = argomenti
            formAvvia.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

End Class
