Imports System.Environment
Imports System.Security.Permissions
Imports Microsoft.Win32

Module Inizia
    ''' <summary>
    ''' Prepares the folders and the log, then validates the arguments. It applies any leftover
    ''' archive and any newly downloaded one, and restarts the runtime if something was installed.
    ''' </summary>
    Sub Main()

        '   verifica/crea directory cache...
        Try
            ' Folder and log setup failures are ignored so the update still proceeds. Both folders
            ' must exist before the log and the extraction target are used.
            If Not IO.Directory.Exists(VariabiliApplicazione.__cartella_common) Then IO.Directory.CreateDirectory(VariabiliApplicazione.__cartella_common)
            If Not IO.Directory.Exists(VariabiliApplicazione.__cartella_common_temp) Then IO.Directory.CreateDirectory(VariabiliApplicazione.__cartella_common_temp)
            LogConsole.setLog()
            LogConsole.log("avviato servizio ver." & Versione_file.Versione(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __runupd_exe)))
        Catch ex As Exception
        End Try

        '   continua...
        Try
            '   lancia aggiornamenti runtime per dati e/o mappe...
            Dim aggiornato As Boolean = False
            ' Returns False on any unrecognised option, in which case nothing is downloaded or
            ' installed.
            If LineaComando.LeggiRigaComando(VariabiliApplicazione.__argomenti) Then

                '   installa 7z...
                Dim init_File7z As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "7za.exe")
                ' The embedded 7za.exe is written only once; an existing copy is kept as is.
                If Not IO.File.Exists(init_File7z) Then
                    IO.File.WriteAllBytes(init_File7z, My.Resources._7za)
                    LogConsole.log("installato " & init_File7z)
                End If

                '   installa runupd...
                Dim runupd_origine As String = IO.Path.Combine(My.Application.Info.DirectoryPath, VariabiliApplicazione.__runupd_exe)
                Dim runupd_destinazione As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common, VariabiliApplicazione.__runupd_exe)

                ' Copies this updater into the common folder only when its version is newer than
                ' the copy already there.
                InstallaFiles.Installa(runupd_origine, runupd_destinazione)

                '   -------------------------------------------------------------
                '   installa componenti di aggiornamento rfrun/rfrun_views_maps
                '   -------------------------------------------------------------
                __aggiornamento.nome_applicazione = __rfrun_exe
                ' These settings are read later by aggiorna_runtime and by the version-list
                ' download, so they must be set before either runs.
                __aggiornamento.directory_aggiornamenti = VariabiliApplicazione.__cartella_common
                __aggiornamento.file_versioni = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "__rel.dat")
                __aggiornamento.file_upgrade = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "__rel.z")
                __aggiornamento.stringa_ricerca = "RF_run"       ' stringa ricercata nel nome_file dell'upgrade

                '   verifica presenza dell'aggiornamento già scaricato
                If IO.File.Exists(__aggiornamento.file_upgrade) Then
                    '   scompatta su cartella __rfrun.data 
                    '   installa il nuovo runtime
                    Dim bat_cmd1 As String = """" & init_File7z & """ e """ & __aggiornamento.file_upgrade & """ -y -o""" & VariabiliApplicazione.__cartella_common_temp & """"
                    ' Wait is True, so extraction completes before the archive is deleted and its
                    ' files installed. 7za e extracts without folder paths and -y answers yes to
                    ' overwrite prompts. This puts every file flat in the temp folder, where
                    ' InstallaAggiornamento looks for them.
                    Shell(bat_cmd1, AppWinStyle.MinimizedNoFocus, True)
                    LogConsole.log("avvio installazione aggiornamento già scaricato " & __aggiornamento.file_upgrade)
                    LogConsole.log(bat_cmd1)
                    ' Deleting the archive prevents it from being applied again on the next run.
                    IO.File.Delete(__aggiornamento.file_upgrade)
                    InstallaAggiornamento()
                    aggiornato = True
                End If

                '   verifica/scarica upgrade file
                If aggiorna_runtime() Then
                    '   scompatta su cartella __rfrun.data 
                    '   installa il nuovo runtime
                    Dim bat_cmd As String = """" & init_File7z & """ e """ & __aggiornamento.file_upgrade & """ -y -o""" & VariabiliApplicazione.__cartella_common_temp & """"
                    Shell(bat_cmd, AppWinStyle.MinimizedNoFocus, True)
                    LogConsole.log("avvio installazione nuovo aggiornamento " & __aggiornamento.file_upgrade)
                    LogConsole.log(bat_cmd)
                    IO.File.Delete(__aggiornamento.file_upgrade)
                    InstallaAggiornamento()
                    aggiornato = True

                End If ' aggiorna_runtime

                ' aggiorna applicazione
                Try
                    If aggiornato Then
                        ' The runtime is relaunched only when at least one archive was applied.
                        ' Failures here are logged and do not stop the final messages.
                        SolnoRa.aggiorna_solnora()
                        ' The executable is started from the common folder as a separate hidden
                        ' process, and Process.Start does not wait for it to finish.
                        Dim psi As New ProcessStartInfo(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __rfrun_exe))
                        psi.UseShellExecute = True
                        psi.WorkingDirectory = VariabiliApplicazione.__cartella_common
                        psi.WindowStyle = ProcessWindowStyle.Hidden

                        ' reinizializza applicazione
                        Process.Start(psi)
                        LogConsole.log("avviato servizio RF_run...")
                    End If
                Catch ex As Exception
                    LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
                End Try

                ' Message boxes appear only when /debug was given; otherwise the outcome is
                ' recorded only in the log.
                If VariabiliApplicazione.__verbose Then MessageBox.Show(Environment.NewLine & "Ricerca aggiornamenti completata correttamente." & Environment.NewLine, "RF_runupd.",
                                                                MessageBoxButtons.OK, MessageBoxIcon.Information)

                LogConsole.log("servizio completato.")

            Else ' linea comando errata...
                If VariabiliApplicazione.__verbose Then MessageBox.Show(Environment.NewLine & "Errore nella sintassi della linea di comando." & Environment.NewLine, "RF_runupd.",
                                                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                LogConsole.log("Errore nella sintassi della linea di comando.")
            End If  ' LeggiRigaComando

        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the extracted runtime files from the temp folder into the common folder, runcheck and
    ''' checker before the executable. Each file is copied only if it is newer than the installed
    ''' one. The temp copy is deleted whenever Installa returns True, including when it was not
    ''' newer.
    ''' </summary>
    Private Sub InstallaAggiornamento()
        Dim origine_rfrun_exe As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common_temp, __rfrun_exe)
        Dim origine_runcheck As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common_temp, __dll_runcheck)
        Dim origine_checker As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common_temp, __dll_checker)

        Dim destinazione_rfrun_exe As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common, __rfrun_exe)
        Dim destinazione_runcheck As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common, __dll_runcheck)
        Dim destinazione_checker As String = IO.Path.Combine(VariabiliApplicazione.__cartella_common, __dll_checker)

        '   cerca runcheck & checker aggiornati
        If IO.File.Exists(origine_runcheck) Then
            If InstallaFiles.Installa(origine_runcheck, destinazione_runcheck) Then IO.File.Delete(origine_runcheck)
        End If

        If IO.File.Exists(origine_checker) Then
            If InstallaFiles.Installa(origine_checker, destinazione_checker) Then IO.File.Delete(origine_checker)
        End If

        If IO.File.Exists(origine_rfrun_exe) Then
            If InstallaFiles.Installa(origine_rfrun_exe, destinazione_rfrun_exe) Then IO.File.Delete(origine_rfrun_exe)
        End If
    End Sub

End Module
