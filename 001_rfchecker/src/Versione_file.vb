Option Strict On
Option Explicit On

Module Versione_file
    '----------------------------------------------------------------------------------------------
    'restituisce la versione di un file formattata su "macro-minor-build-revision"
    'parametri:
    '1 - FullPath del file da analizzare
    'output:
    'variante stringa su macro-minor-build-revision
    '----------------------------------------------------------------------------------------------
    Public Function Versione(nome_file As String) As String
        Dim myfi As FileVersionInfo
        Dim myVersion As String = String.Empty

        Try
            'preverifica sulla versione del file
            If IO.File.Exists(nome_file) = True Then
                myfi = FileVersionInfo.GetVersionInfo(nome_file)
                myVersion = myfi.FileMajorPart.ToString("00") + myfi.FileMinorPart.ToString("00") + myfi.FileBuildPart.ToString("00") + myfi.FilePrivatePart.ToString("00")
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString() + _
                                          Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try

        ' Returns an empty string when the file is missing or reading it fails.
        Return myVersion

    End Function

End Module
