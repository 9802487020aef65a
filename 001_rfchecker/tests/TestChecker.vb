''' <summary>
''' Runs the checker from end to end. Each test resets the globals with Prepara, may register a
''' management program holding a blocked licence key through RobotBloccato, and then calls
''' RF_start.avvia inside Chiudendo so every modal dialog is recorded and closed. The assertions
''' read those dialog descriptions, the task list written by SCHTASKS and the __rel.log file in the
''' common folder.
''' </summary>
Public Class TestChecker

    ''' <summary>
    ''' Gestionale Robot registrato con una key di licenza bloccata; restituisce il file della key.
    ''' </summary>
    Private Function RobotBloccato(base As String) As String
        Dim programmi As String = Path.Combine(base, "robot")
        Directory.CreateDirectory(Path.Combine(programmi, "bin"))
        ' Registers both PathARC and PathEXE; TestLicenza shows that a registration needs both,
        ' and that the key path is PathEXE\bin\RF_check.dll.
        RegistraGestionale("Robot", "PathARC", Path.Combine(base, "archivi"))
        RegistraGestionale("Robot", "PathEXE", programmi)
        Dim key_file As String = Path.Combine(programmi, "bin", "RF_check.dll")
        ' Abilitato False is what makes the checker show the "non abilitata" licence dialog.
        Dim key As New __KeyGestionale(key_file, String.Empty) With {.Codice = "123", .Abilitato = False}
        key.scrivi()
        ' The old timestamp lets the test detect at the end that the checker rewrote the key.
        File.SetLastWriteTime(key_file, New Date(2020, 1, 1))
        Return key_file
    End Function

    <Fact>
    Public Sub Il_controllo_registra_i_task_riscrive_la_key_e_mostra_il_blocco()
        Dim base As String = Prepara()
        Dim key_file As String = RobotBloccato(base)

        ' "/log" turns the log file on. The Call New form runs avvia on an instance without a
        ' variable.
        Dim visti = Chiudendo(Sub() Call New RF_start().avvia(Argomenti("/log")))

        Assert.Contains(visti, Function(v) v.StartsWith("RF_LicenzaForm|") AndAlso v.Contains("Postazione/licenza non abilitata"))
        ' Six tasks, SeaCheck0 to SeaCheck5; a tab follows the name on each task line, so
        ' SeaCheck1 cannot match SeaCheck10.
        For i As Integer = 0 To 5
            Assert.Contains("SeaCheck" & i & vbTab, Tasks())
        Next
        Assert.True(File.GetLastWriteTime(key_file) > New Date(2020, 1, 1))
        Dim log As String = File.ReadAllText(Path.Combine(__cartella_common, "__rel.log"))
        Assert.Contains("avviato checker", log)
        Assert.Contains("task create 'SeaCheck5'", log)
        Assert.Contains("controllo completato.", log)
    End Sub

    <Fact>
    Public Sub Senza_gestionale_il_controllo_lo_annota_e_non_crea_task()
        Prepara()
        Chiudendo(Sub() Call New RF_start().avvia(Argomenti("/log")))
        Assert.Contains("nessun gestionale trovato.", File.ReadAllText(Path.Combine(__cartella_common, "__rel.log")))
        Assert.Equal(String.Empty, Tasks())
    End Sub

    <Fact>
    Public Sub La_registrazione_rifiuta_un_codice_non_numerico_e_annota_la_scrittura_rifiutata()
        Dim base As String = Prepara()
        RobotBloccato(base)
        Dim gestore As Action(Of Form) =
            Sub(f)
                Dim accesso As __CodiceAccesso = CType(f, __CodiceAccesso)
                ' ValidateChildren with "abc" must raise the "Codice inserito non valido."
                ' message, which Chiudendo records; a numeric code is then entered and confirmed.
                accesso.ClienteTextBox.Text = "abc"
                accesso.ValidateChildren()
                accesso.ClienteTextBox.Text = "456"
                accesso.OK.PerformClick()
                accesso.Close()
            End Sub

        ' "/reg" makes Inizia open the registration dialog, which is handed to gestore.
        Dim visti = Chiudendo(Sub() Call New RF_start().avvia(Argomenti("/reg", "/log")), gestore)

        Assert.Contains(visti, Function(v) v.StartsWith("__CodiceAccesso|"))
        Assert.Contains(visti, Function(v) v.Contains("Codice inserito non valido."))
        Dim log As String = File.ReadAllText(Path.Combine(__cartella_common, "__rel.log"))
        ' The entered code and a SalvaCodici entry must both reach the log.
        Assert.Contains("registrazione utente : 456", log)
        Assert.Contains("SalvaCodici", log)
    End Sub

    <Fact>
    Public Sub Sendlog_annota_la_scrittura_rifiutata_dello_storico()
        Dim base As String = Prepara()
        RobotBloccato(base)
        ' /sendlog alone turns the log on and sends the history. The test expects that step to
        ' fail, so Inizia's catch logs ERRORE with a stack trace that names ID_Storico_Gestionale.
        Chiudendo(Sub() Call New RF_start().avvia(Argomenti("/sendlog")))
        Dim log As String = File.ReadAllText(Path.Combine(__cartella_common, "__rel.log"))
        Assert.Contains("ERRORE", log)
        Assert.Contains("ID_Storico_Gestionale", log)
    End Sub

End Class
