Imports System.Net

Module Aggiornamento
    ''' <summary>
    ''' Client used only to download the chosen archive; ScaricaElencoVersioni must have fetched the
    ''' version list before this is used.
    ''' </summary>
    Private WithEvents W As New WebClient

    ''' <summary>
    ''' Returns True once an archive newer than the installed components has been saved as
    ''' file_upgrade. Returns False when the list cannot be fetched, no entry matches, or any step
    ''' throws; errors are logged.
    ''' </summary>
    Function aggiorna_runtime() As Boolean
        Try
            If __aggiornamento.ScaricaElencoVersioni Then
                Dim file_elenco As String() = IO.File.ReadAllLines(__aggiornamento.file_versioni)
                Dim nome_archivio As String
                For Each item In file_elenco
                    ' Each list line is decrypted into an archive file name.
                    nome_archivio = __crypt.RijndaelDecrypt(String.Empty, __crypt.ToByte2(item))
                    Dim parti = Split(IO.Path.GetFileNameWithoutExtension(nome_archivio), "-")
                    ' Only names with exactly five dash-separated parts are considered, and the
                    ' first part must contain stringa_ricerca, ignoring case.
                    If parti.Length = 5 AndAlso LCase(parti(0)).Contains(LCase(__aggiornamento.stringa_ricerca)) Then
                        ' Builds the release from the four numeric parts, each padded to two
                        ' digits. For example, RF_run-1-12-0-3 with any extension gives 01120003.
                        Dim release_file_upgrade = parti(1).PadLeft(2, "0") & parti(2).PadLeft(2, "0") & parti(3).PadLeft(2, "0") & parti(4).PadLeft(2, "0")
                        LogConsole.log("upgrade disponibile ver." & release_file_upgrade)
                        Dim release_check As String = Versione_file.Versione(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __dll_checker))
                        Dim release_run As String = Versione_file.Versione(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __rfrun_exe))
                        Dim release_runcheck As String = Versione_file.Versione(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __dll_runcheck))

                        ' The versions are compared as strings, character by character. Only the
                        ' runcheck and checker versions decide; the run executable's version is
                        ' just logged.
                        If release_file_upgrade > release_runcheck OrElse release_file_upgrade > release_check Then
                            LogConsole.log("rfrun ver." & release_run)
                            LogConsole.log("runcheck ver." & release_runcheck)
                            LogConsole.log("checker ver." & release_check)
                            LogConsole.log("upgrade ver." & release_file_upgrade)
                            Dim nome_file_upgrade As String = IO.Path.Combine(__aggiornamento.directory_aggiornamenti, nome_archivio)
                            ' The old file_upgrade is removed first because File.Move fails when
                            ' the target already exists.
                            IO.File.Delete(__aggiornamento.file_upgrade)
                            Dim url = New Uri("https://" & __aggiornamento.server_download & "/download/" & nome_archivio)
                            W.DownloadFile(url, nome_file_upgrade)
                            IO.File.Move(nome_file_upgrade, __aggiornamento.file_upgrade)
                            ' Stops at the first qualifying entry, so later lines of the list are
                            ' not examined.
                            Return True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try
        Return False
    End Function

End Module
