Imports System.Collections.ObjectModel
Imports System.Configuration

''' <summary>
''' Form senza controlli mostrato da RF_start.avvia: una volta visualizzato esegue il controllo e si chiude.
''' </summary>
Public Class Inizia
    Inherits Form

    ''' <summary>
    ''' Arguments must be set by the caller before the form is shown; LeggiRigaComando turns them
    ''' into the global flags read by every step below.
    ''' </summary>
    Public Property argomenti As ReadOnlyCollection(Of String)

    Private Sub Inizia_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Try
            ' When LeggiRigaComando returns False, none of the checks run, but the two Close calls
            ' at the end still do.
            If LeggiRigaComando(argomenti) Then

                ' The common folder has to exist before LogConsole.setLog starts the log file, and
                ' only the auto-log and send-log flags turn that file on.
                If __autolog OrElse __sendlog Then
                    If Not IO.Directory.Exists(__cartella_common) Then IO.Directory.CreateDirectory(__cartella_common)
                    LogConsole.setLog()
                End If

                __release_checker = Versione(__dll_checker)
                __os_version = Versione_OS()
                __MAC = __lan.IndirizzoMAC()
                'la connessione alle licenze viene dalla configurazione del programma ospite
                __connessione_licenze = ConfigurationManager.AppSettings("connessione_licenze") & String.Empty

                If __verbose Then lf.Show()
                LogConsole.log("avviato checker ver." & __release_checker & " - linea comando: " & __linea_comando)

                ' CercaPresenzaSolnora fills __gestionale and __key_file_gestionale, which are
                ' used next; when it returns False, no key is read and no task is scheduled.
                If CercaPresenzaSolnora() Then
                    LogConsole.log("gestionale " & __gestionale & " - key " & __key_file_gestionale)
                    lf.add("licenza...", RF_LicenzaForm.index_immagine.certificato)
                    __gest = New __KeyGestionale(__key_file_gestionale, __connessione_licenze)
                    __gest.leggi_database()
                    If __registrazione Then
                        ' The registration dialog is modal, so Gestionale_Machine runs only after
                        ' it closes and sees any code entered in it.
                        Using registrazione As New __CodiceAccesso
                            registrazione.ShowDialog()
                        End Using
                    End If
                    Gestionale_Machine()
                    crea_pianificazione()
                    LogConsole.log("controllo completato.")
                    ' Sends the whole log file, which exists because __sendlog also turned logging
                    ' on above.
                    If __sendlog Then ID_Storico_Gestionale(IO.File.ReadAllText(LogConsole.__log))
                Else
                    LogConsole.log("nessun gestionale trovato.")
                End If

            End If
        Catch ex As Exception
            ' Any exception skips the remaining steps. It is logged with its stack trace, and a
            ' dialog is shown only when not silent.
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
            If Not __silenzioso Then __RF_errore.Show(ex)
        End Try
        ' Both forms close on every path, including errors and a rejected command line.
        lf.Close()
        Me.Close()
    End Sub

End Class
