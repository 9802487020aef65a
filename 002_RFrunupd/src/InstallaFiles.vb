''' <summary>
''' Installs a single file by copying it over its destination when the source's version string sorts
''' higher than the destination's, logging each copy.
''' </summary>
Module InstallaFiles
  Public Function Installa(ByVal FileOrigine As String, ByVal FileDestinazione As String) As Boolean
        Installa = False
        Try
            If Not IO.File.Exists(FileOrigine) Then Return Installa 'exit
            If FileOrigine.ToLower <> FileDestinazione.ToLower Then
                Dim VersioneOrigine As String = Versione_file.Versione(FileOrigine)
                Dim VersioneDestinazione As String = Versione_file.Versione(FileDestinazione)
                If VersioneOrigine > VersioneDestinazione Then
                    IO.File.Copy(FileOrigine, FileDestinazione, True)
                    LogConsole.log("installato " & FileDestinazione & " ver." & VersioneOrigine)
                End If
            End If
            ' True also when the paths match ignoring case or the source is not newer; False only
            ' when the source is missing or an error occurs.
            Installa = True
        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try
    End Function
End Module
