''' <summary>
''' Tests the checker's parts one at a time: command-line parsing, the registry search for the
''' management program, writing and reading the encrypted key file, the choice of licence message in
''' Gestionale_Machine, the licence dialog, error display and version reading. Every test starts
''' from Prepara. Messaggi runs Gestionale_Machine for a given key and returns the single dialog it
''' opens, while Chiudendo closes dialogs so that the calls return.
''' </summary>
Public Class TestLicenza

    <Fact>
    Public Sub Le_opzioni_della_linea_comando_impostano_i_flag()
        Prepara()
        ' An unknown option still gives True here, and "/DEBUG" turns __silenzioso off.
        Assert.True(LeggiRigaComando(Argomenti("/install", "/DEBUG", "/reg", "/log", "/sendlog", "/verbose", "/w", "/ignota")))
        Assert.True(__install AndAlso __registrazione AndAlso __autolog AndAlso __sendlog AndAlso __verbose AndAlso __w10)
        Assert.False(__silenzioso)
    End Sub

    <Fact>
    Public Sub Il_gestionale_si_cerca_prima_Robot_poi_eBridge()
        Dim base As String = Prepara()
        ' With nothing registered, the search fails and the type stays Nothing.
        Assert.False(CercaPresenzaSolnora())
        Assert.Equal(TipoGestionale.Nessuno, __tipo_gestionale)

        ' A name with only PathEXE is skipped, so the second registration, which has PathARC, wins
        ' and supplies the archive folder.
        RegistraGestionale("Robot", "PathEXE", Path.Combine(base, "robot"))
        RegistraGestionale("BridgeForWindows", "PathARC", Path.Combine(base, "arc_bridge"))
        Assert.True(CercaPresenzaSolnora())
        Assert.Equal(TipoGestionale.eBridge, __tipo_gestionale)
        Assert.Equal(Path.Combine(base, "arc_bridge"), __archivi_gestionale)

        ' Once the first name also has PathARC it takes priority, and the key file is its PathEXE
        ' plus bin\RF_check.dll.
        RegistraGestionale("Robot", "PathARC", Path.Combine(base, "arc_robot"))
        Assert.True(CercaPresenzaSolnora())
        Assert.Equal(TipoGestionale.Robot, __tipo_gestionale)
        Assert.Equal(Path.Combine(base, "robot", "bin\RF_check.dll"), __key_file_gestionale)
    End Sub

    <Fact>
    Public Sub La_key_scritta_si_rilegge_anche_quando_il_database_rifiuta()
        Dim base As String = Prepara()
        Dim key_file As String = Path.Combine(base, "RF_check.dll")
        Dim scritta As New __KeyGestionale(key_file, String.Empty) With {
            .Codice = "77", .Abilitato = False, .scadenza2 = New Date(2021, 3, 4), .Messaggio2 = "licenza scaduta", .Visto1 = True}
        ' Every field set here must come back unchanged after the file is read.
        Assert.True(scritta.scrivi())

        Dim letta As New __KeyGestionale(key_file, String.Empty)
        ' leggi_database still returns True and loads the fields from the file written above.
        Assert.True(letta.leggi_database())
        Assert.Equal("77", letta.Codice)
        Assert.False(letta.Abilitato)
        Assert.Equal(New Date(2021, 3, 4), letta.scadenza2)
        Assert.Equal("licenza scaduta", letta.Messaggio2)
        Assert.True(letta.Visto1)
    End Sub

    <Fact>
    Public Sub Una_key_con_meno_di_dodici_campi_viene_cancellata()
        Dim base As String = Prepara()
        Dim key_file As String = Path.Combine(base, "RF_check.dll")
        Dim cifratura As New RF_Crypt
        ' Three "§"-separated fields encrypted with the default key are fewer than twelve, so
        ' leggi deletes the file, still returns True and leaves Codice empty.
        File.WriteAllText(key_file, cifratura.ToHex2(cifratura.RijndaelEncrypt(Nothing, "False§77§True")))
        Dim letta As New __KeyGestionale(key_file, String.Empty)
        Assert.True(letta.leggi())
        Assert.False(File.Exists(key_file))
        Assert.Equal(String.Empty, letta.Codice)
    End Sub

    Private Function Messaggi(key As __KeyGestionale) As List(Of String)
        ' Messaggi sets the global key, re-enables the program and makes a fresh lf, then requires
        ' exactly one dialog.
        __gest = key
        __gestionale_abilitato = True
        lf = New RF_LicenzaForm
        Dim visti = Chiudendo(Sub() Gestionale_Machine())
        Assert.Single(visti)
        Return visti
    End Function

    <Fact>
    Public Sub I_messaggi_di_licenza_seguono_la_priorita()
        Dim base As String = Prepara()
        Dim key_file As String = Path.Combine(base, "RF_check.dll")
        Dim ieri As Date = Now.AddDays(-1)

        ' A disabled licence gives the "non abilitata" message with Visto disabled, and the key
        ' file gets written.
        Dim visti = Messaggi(New __KeyGestionale(key_file, "") With {.Codice = "1", .LicenzaAbilitata = False})
        Assert.Contains("Postazione/licenza non abilitata", visti(0))
        Assert.EndsWith("visto abilitato False", visti(0))
        Assert.True(File.Exists(key_file))

        ' When both the second expiry and the licence expiry are past, Messaggio2 wins over
        ' MsgLic2, and the program is disabled.
        visti = Messaggi(New __KeyGestionale(key_file, "") With {.Codice = "1", .scadenza2 = ieri, .Messaggio2 = "seconda scadenza", .ScadLic2 = ieri, .MsgLic2 = "licenza"})
        Assert.Contains("|seconda scadenza|visto abilitato False", visti(0))
        Assert.False(__gestionale_abilitato)

        ' With only ScadLic2 past, MsgLic2 is shown.
        visti = Messaggi(New __KeyGestionale(key_file, "") With {.Codice = "1", .ScadLic2 = ieri, .MsgLic2 = "licenza scaduta"})
        Assert.Contains("|licenza scaduta|visto abilitato False", visti(0))
        Assert.False(__gestionale_abilitato)

        ' A key with no fields set asks for user registration.
        visti = Messaggi(New __KeyGestionale(key_file, ""))
        Assert.Contains("E' necessario effettuare la registrazione utente.", visti(0))
    End Sub

    <Fact>
    Public Sub Il_dialogo_di_licenza_mostra_i_dati_e_Continua_lo_chiude()
        Prepara()
        Dim sorgente As New ListView
        sorgente.Items.Add(New ListViewItem(New String() {"", "task..."}))
        ' The release string is shown exactly as passed, with no formatting.
        Dim dialogo As New RF_LicenzaForm With {.testo = "messaggio", .titolo = "titolo", .codice_cliente = "123", .release = "01020304", .listview_sorgente = sorgente}
        Dim righe As Integer = 0, cliente As String = "", release As String = ""
        Dim visti = Chiudendo(Sub()
                                  AddHandler dialogo.Shown, Sub()
                                                                righe = dialogo.ListView1.Items.Count
                                                                cliente = dialogo.ClienteLabel.Text
                                                                release = dialogo.ReleaseLabel.Text
                                                            End Sub
                                  dialogo.ShowDialog()
                              End Sub)
        ' A dialog opened directly keeps Visto enabled; the click made by Chiudendo leaves it
        ' hidden, as the last assertion checks.
        Assert.Equal("RF_LicenzaForm|titolo|messaggio|visto abilitato True", visti(0))
        Assert.Equal(1, righe)
        Assert.Equal("123", cliente)
        Assert.Equal("01020304", release)
        Assert.False(dialogo.Visible)
    End Sub

    <Fact>
    Public Sub Con_debug_gli_errori_si_mostrano()
        Dim base As String = Prepara()
        __silenzioso = False
        ' The "manca" folder does not exist, so scrivi fails. With __silenzioso False the error
        ' dialog appears and must name __KeyGestionale.scrivi, and ERRORE goes to
        ' LogConsole.__log.
        Dim key As New __KeyGestionale(Path.Combine(base, "manca", "RF_check.dll"), String.Empty)
        Dim visti = Chiudendo(Sub() key.scrivi())
        Assert.Contains(visti, Function(v) v.Contains("__KeyGestionale.scrivi"))
        Assert.Contains("ERRORE", File.ReadAllText(LogConsole.__log))
    End Sub

    <Fact>
    Public Sub Versione_legge_la_versione_del_file_e_Versione_OS_il_registro()
        Prepara()
        Assert.Equal("01000000", Versione(GetType(RF_start).Assembly.Location))
        Assert.Equal(String.Empty, Versione(Path.Combine(CartellaTemp(), "manca.dll")))
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentVersion", "6.3")
        ' Versione_OS returns the CurrentVersion value of that HKEY_LOCAL_MACHINE key.
        Assert.Equal("6.3", Versione_OS())
    End Sub

End Class
