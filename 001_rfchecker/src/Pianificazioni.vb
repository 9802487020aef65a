Imports System.IO

''' <summary>
''' Keeps the daily SeaCheck tasks and a per-user task in the Windows Task Scheduler by running
''' SCHTASKS as a hidden child process for each query, create and delete; crea_pianificazione is the
''' entry point, and the private helpers share its logging and its error display.
''' </summary>
Module Pianificazioni

    'SCHTASKS /DELETE /F /TN NomeOperazione
    Private Function cancella_task(ByVal nome_pianificazione As String) As Boolean
        ' Deletes one task with /F so SCHTASKS does not prompt, quoting the name so names with
        ' spaces stay whole. Returns True whenever no exception is raised, even when SCHTASKS
        ' exits non-zero; a failed delete shows only as the logged exit code and error text.
        Try
            Dim _esito As Integer
            Dim _processo As New Process

            With _processo
                .StartInfo.FileName = "SCHTASKS"
                .StartInfo.Arguments = "/delete /F /TN """ & nome_pianificazione & """"
                .StartInfo.UseShellExecute = False
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .StartInfo.RedirectStandardError = True
                .StartInfo.RedirectStandardOutput = False
                .StartInfo.CreateNoWindow = True
                .Start()
                Dim _errori_ As String
                With .StandardError
                    ' Standard error is read to its end before WaitForExit so the child cannot
                    ' block on a full pipe while this process waits for it to exit.
                    _errori_ = .ReadToEnd
                End With
                .WaitForExit()
                _esito = .ExitCode
                log("task delete '" & nome_pianificazione & "'  - exit code " & _esito.ToString)
                If _esito <> 0 Then
                    log(_errori_)
                End If
                .Dispose()
            End With
            Return True
        Catch er As Exception
            ' Any exception is logged with its message and stack trace, the error form is shown
            ' only outside silent mode, and the function then falls through to return False.
            log("ERRORE" & Environment.NewLine & Environment.NewLine & er.Message.ToString & Environment.NewLine & Environment.NewLine & er.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
            If Not __silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates the daily task nome_pianificazione, running nome_applicazione at orario with
    ''' optional argomenti. lista_pianificazioni is the CSV output of an earlier SCHTASKS query;
    ''' under __install it is ignored and the task is always created. Returns True once SCHTASKS has
    ''' run, whatever its exit code, so the caller counts it as a change.
    ''' </summary>
    Private Function crea_task(ByVal nome_pianificazione As String, ByVal lista_pianificazioni As String, ByVal nome_applicazione As String, ByVal orario As String, Optional ByVal argomenti As String = "") As Boolean
        Dim _creato As Boolean = False
        'SCHTASKS /CREATE /TN NomeOperazione /SC DAILY /ST OraInizio 
        'SCHTASKS /CREATE /TN NomeOperazione /SC DAILY /ST OraInizio /RL HIGHEST /F 
        'SCHTASKS /CREATE /TN NomeOperazione /SC DAILY /ST OraInizio /RU SYSTEM 

        Try
            Dim _processo As Process
            ' _win_xp holds when __os_version sorts below "6" as a string; it selects the SYSTEM
            ' account without /F instead of the highest run level with /F.
            Dim _win_xp As Boolean = __os_version < "6"

            ' A task counts as present when its name is followed directly by a closing quote and a
            ' comma, the way a name field ends in CSV output; e.g. SeaCheck0 matches SeaCheck0",
            ' but a listed SeaCheck01 does not.
            If __install OrElse Not lista_pianificazioni.Contains(nome_pianificazione & """,") Then

                If _win_xp Then
                    ' The XP argument set carries no /F, so an existing task is deleted first to
                    ' let the create go through.
                    cancella_task(nome_pianificazione)
                End If

                'pianificazione non trovata
                _processo = New Process
                With _processo
                    .StartInfo.FileName = "SCHTASKS"
                    ' Trace with argomenti "/log": /TR "\"<app path>\" /log " then " /RL HIGHEST
                    ' /F " on newer systems. The escaped inner quotes keep the program path one
                    ' token inside the /TR value, the arguments follow it, and the final quote
                    ' character closes the value.
                    .StartInfo.Arguments = ("/create /TN " & nome_pianificazione & " " _
                                            & "/SC DAILY " _
                                            & "/ST " & orario & " " _
                                            & "/TR " & """" & "\" & """" & nome_applicazione & "\" & """") _
                                            + IIf(Not argomenti = String.Empty, " " & argomenti & " ", String.Empty) + """"c _
                                            + IIf(_win_xp, " /RU SYSTEM ", " /RL HIGHEST /F ")
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                    .StartInfo.RedirectStandardError = True
                    .StartInfo.RedirectStandardOutput = False
                    .StartInfo.CreateNoWindow = True
                    .Start()
                    Dim _esito As Integer
                    Dim _errori_ As String
                    With .StandardError
                        _errori_ = .ReadToEnd
                    End With
                    .WaitForExit()
                    _esito = .ExitCode
                    log("task create '" & nome_pianificazione & "'  - exit code " & _esito.ToString)
                    If _esito <> 0 Then
                        log(_errori_)
                    End If
                    _creato = True
                    .Dispose()
                End With
            End If
        Catch er As Exception
            log("ERRORE" & Environment.NewLine & Environment.NewLine & er.Message.ToString & Environment.NewLine & Environment.NewLine & er.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
            If Not __silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return _creato
    End Function


    ''' <summary>
    ''' Queries existing tasks once, creates any missing SeaCheck0 to SeaCheck5 tasks and the
    ''' per-user Robot_ task, then tells the user whether anything was created unless __silenzioso
    ''' is set. Under __install nothing is queried, so the list stays empty and every task is
    ''' created again.
    ''' </summary>
    Public Sub crea_pianificazione()
        Try
            Dim _creato As Boolean
            Dim _lista_schtask_nt4 As String
            Dim _nome_pianificazione As String
            ' Both programs run from __cartella_common; for the rfrun path only the file name of
            ' __rfrun_exe is kept.
            Dim _path_rfrun As String = Path.Combine(__cartella_common, Path.GetFileName(__rfrun_exe))
            Dim _path_seacheck_upd As String = Path.Combine(__cartella_common, __runupd_exe)
            Dim _win_xp As Boolean = __os_version < "6"

            _creato = False
            _nome_pianificazione = String.Empty
            _lista_schtask_nt4 = String.Empty
            lf.add("task...", -1)
            ' Outdated SeaCheck2, SeaCheck3 and SeaCheck5 are deleted before the query below, so
            ' they are absent from the list and crea_task recreates them with the current times
            ' and arguments.
            CancellaVecchiaSeaCheck()
            If Not __install Then
                'recupera l'elenco delle pianificazioni attive
                Dim _processo As New Process
                With _processo
                    .StartInfo.FileName = "SCHTASKS"
                    ' /fo csv gives one quoted, comma-separated line per task, and the name checks
                    ' below search this text as a plain string.
                    .StartInfo.Arguments = "/query /fo csv "
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                    .StartInfo.RedirectStandardError = False
                    .StartInfo.RedirectStandardOutput = True
                    .StartInfo.CreateNoWindow = True
                    .Start()
                    With .StandardOutput
                        _lista_schtask_nt4 = .ReadToEnd
                    End With
                    .WaitForExit()
                    ' The list is logged only outside silent mode or when __gest.Error2 is set;
                    ' the query result is used for the checks either way.
                    If Not __silenzioso OrElse __gest.Error2 Then
                        Dim _esito As Integer = .ExitCode
                        If _esito = 0 Then
                            log("task query exit code " & _esito.ToString)
                        Else
                            log("task query exit code " & _esito.ToString & "  *** ERRORE ***")
                        End If
                        log(__separatore)
                        Dim _lista() As String = _lista_schtask_nt4.Split(Environment.NewLine)
                        Dim _temp As String = "elenco pianificazioni esistenti:" & Environment.NewLine
                        For Each lt As String In _lista
                            ' Only lines mentioning seacheck, in any letter case, go into the log,
                            ' each indented by 72 spaces.
                            If lt.ToLower.Contains("seacheck") Then
                                ' Any line feed left on a line by the split is removed before the
                                ' line is logged.
                                lt = lt.Replace(vbLf, "")
                                _temp &= Space(72) & lt & Environment.NewLine
                            End If
                        Next
                        log(_temp)
                    End If
                    .Dispose()
                End With
            End If
            ' A listed RobotEvolution task is removed, using the same quote-and-comma test so that
            ' only the whole name matches.
            If _lista_schtask_nt4.Contains("RobotEvolution"",") Then
                cancella_task("RobotEvolution")
            End If

            'create IN/OUT UPDATE up/down
            If crea_task("SeaCheck0", _lista_schtask_nt4, _path_seacheck_upd, "10:00:00") Then _creato = True
            If crea_task("SeaCheck1", _lista_schtask_nt4, _path_seacheck_upd, "16:00:00") Then _creato = True

            'create
            If crea_task("SeaCheck2", _lista_schtask_nt4, _path_rfrun, "10:30:00", "/log") Then _creato = True
            If crea_task("SeaCheck3", _lista_schtask_nt4, _path_rfrun, "14:00:00") Then _creato = True
            If crea_task("SeaCheck4", _lista_schtask_nt4, _path_rfrun, "16:30:00") Then _creato = True
            If crea_task("SeaCheck5", _lista_schtask_nt4, _path_rfrun, "06:15:00", "/log") Then _creato = True

            'crea-cancella USER BACK-TASK disclp
            _nome_pianificazione = "Robot_" & Environment.UserName
            ' The per-user task is created only on non-XP systems with __w10 set; when __w10 is
            ' clear, an existing Robot_ task for this user is deleted instead.
            If Not _win_xp AndAlso __w10 Then
                'la pianificazione non esiste ancora
                If __install OrElse Not _lista_schtask_nt4.Contains(_nome_pianificazione & """,") Then
                    'crea task utente
                    Dim _processo As New Process
                    With _processo
                        .StartInfo.FileName = "SCHTASKS"
                        ' The task runs once at 04:00 under the current user at the highest level,
                        ' launching runprg.exe from the bin folder of __programmi_gestionale with
                        ' robotdisclp.exe as its argument; /F replaces an existing task of the
                        ' same name.
                        .StartInfo.Arguments = "/create /F /TN """ & _nome_pianificazione & """ /SC ONCE /ST 04:00 " _
                                                    & "/RL HIGHEST  /RU """ & Environment.UserName & """ " _
                                                    & "/TR " & """" & "\" & """" & __programmi_gestionale & "\bin\runprg.exe\" & """" & " robotdisclp.exe " & """"
                        .StartInfo.WorkingDirectory = __programmi_gestionale
                        .StartInfo.UseShellExecute = False
                        .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                        .StartInfo.RedirectStandardError = True
                        .StartInfo.RedirectStandardOutput = False
                        .StartInfo.CreateNoWindow = True
                        .Start()
                        Dim _errori_ As String
                        With .StandardError
                            _errori_ = .ReadToEnd
                        End With
                        .WaitForExit()
                        Dim _esito As Integer = .ExitCode
                        log("task create '" & _nome_pianificazione & "'  - exit code " & _esito.ToString)
                        If _esito <> 0 Then
                            log(_errori_)
                        End If
                        ' As in crea_task, _creato is set whatever the exit code.
                        _creato = True
                        .Dispose()
                    End With
                End If
            ElseIf Not __w10 AndAlso _lista_schtask_nt4.Contains(_nome_pianificazione & """,") Then
                cancella_task(_nome_pianificazione)
            End If

            ' _creato is True when any SCHTASKS create ran during this call.
            If _creato Then lf.add("task creating...", RF_LicenzaForm.index_immagine.calendar16)
            If Not __silenzioso Then
                If _creato Then
                    ' The name shown is _nome_pianificazione, which at this point holds the Robot_
                    ' name of the current user.
                    MessageBox.Show(Environment.NewLine & "Create pianificazioni '" & _nome_pianificazione & "'" & Environment.NewLine, "Installazione.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(Environment.NewLine & "Non sono state create/modificate pianificazioni." & Environment.NewLine, "Installazione.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch er As Exception
            log("ERRORE" & Environment.NewLine & Environment.NewLine & er.Message.ToString & Environment.NewLine & Environment.NewLine & er.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
            If Not __silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
    End Sub

    'cancella SeaCheck non utilizzate
    Private Sub CancellaVecchiaSeaCheck()
        ' Each check reads the verbose CSV of one task; an empty result, because the task is
        ' absent or __install is set, deletes nothing. A present task whose text lacks the
        ' expected marker is deleted, and the later create restores it.
        Dim _nome_pianificazione As String = String.Empty
        Dim _iniz_pianificazione As String = String.Empty
        _nome_pianificazione = "SeaCheck2"
        _iniz_pianificazione = cerca_task(_nome_pianificazione)
        ' SeaCheck2 is kept only if " /log" stands right before the end of a quoted field, as in
        ' its command line when created with that argument.
        If _iniz_pianificazione <> String.Empty AndAlso Not _iniz_pianificazione.ToLower.Contains(" /log"",") Then
            cancella_task(_nome_pianificazione)
        End If
        _nome_pianificazione = "SeaCheck3"
        _iniz_pianificazione = cerca_task(_nome_pianificazione)
        ' SeaCheck3 is kept only if some field starts with 14, as a 14:00:00 start time does; one
        ' set to 15:00 would be deleted.
        If _iniz_pianificazione <> String.Empty AndAlso Not _iniz_pianificazione.ToLower.Contains("""14") Then
            cancella_task(_nome_pianificazione)
        End If
        _nome_pianificazione = "SeaCheck5"
        _iniz_pianificazione = cerca_task(_nome_pianificazione)
        ' SeaCheck5 is kept when a field starts with 06 or with 6, so its 06:15 start time matches
        ' whether or not the hour is zero-padded.
        If _iniz_pianificazione <> String.Empty AndAlso Not _iniz_pianificazione.ToLower.Contains("""06") AndAlso Not _iniz_pianificazione.ToLower.Contains("""6") Then
            cancella_task(_nome_pianificazione)
        End If
    End Sub

    ''' <summary>
    ''' Returns the verbose CSV that SCHTASKS prints for one task, or an empty string under
    ''' __install or when an exception occurs. The output is returned regardless of the exit code.
    ''' </summary>
    Private Function cerca_task(ByVal nome_pianificazione As String) As String
        Dim _info_pianificazione As String = String.Empty
        Try
            If Not __install Then
                'recupera le informazioni della pianificazione
                Dim _processo = New Process
                With _processo
                    .StartInfo.FileName = "SCHTASKS"
                    ' /tn limits the query to one task, and /v adds the detailed columns, such as
                    ' the command and start time, that CancellaVecchiaSeaCheck searches.
                    .StartInfo.Arguments = "/query /fo csv /tn " & nome_pianificazione & " /v"
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                    .StartInfo.RedirectStandardError = False
                    .StartInfo.RedirectStandardOutput = True
                    .StartInfo.CreateNoWindow = True
                    .Start()
                    With .StandardOutput
                        _info_pianificazione = .ReadToEnd
                    End With
                    .WaitForExit()
                    ' The exit code is logged only outside silent mode.
                    If Not __silenzioso Then
                        Dim _esito As Integer = .ExitCode
                        If _esito = 0 Then
                            log("task query " & nome_pianificazione & " exit code " & _esito.ToString)
                        Else
                            log("task query " & nome_pianificazione & " exit code " & _esito.ToString & "  *** ERRORE ***")
                        End If
                        log("")
                    End If
                    .Dispose()
                End With
            End If
        Catch er As Exception
            log("ERRORE" & Environment.NewLine & Environment.NewLine & er.Message.ToString & Environment.NewLine & Environment.NewLine & er.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
            If Not __silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return _info_pianificazione
    End Function

End Module
