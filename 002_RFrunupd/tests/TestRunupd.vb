Imports System.Collections.ObjectModel
Imports System.IO.Compression
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TestRunupd

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder.
    ''' </summary>
    Private ReadOnly base As String = Path.Combine(Path.GetTempPath(), "rfupd_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly server_cartella As String = Path.Combine(base, "server")
    ''' <summary>
    ''' The test assembly has file version 9 ("09000000"); the program assembly below has version 1
    ''' ("01000000").
    ''' </summary>
    Private ReadOnly versione9 As String = GetType(TestRunupd).Assembly.Location
    Private ReadOnly versione1 As String = GetType(RF_runupd.__Upgrade).Assembly.Location
    Private ReadOnly eseguibile As String = Path.Combine(base, "7za.exe")

    Public Sub New()
        Directory.CreateDirectory(server_cartella)
        ' The archive tool's bytes come from the program's resources.
        File.WriteAllBytes(eseguibile, Global.RF_runupd.My.Resources._7za)
        ' The constructor runs before every test and resets the program's module globals and the
        ' registry.
        __cartella_common = Path.Combine(base, "common")
        __cartella_common_temp = __cartella_common & "\__rfrun.data"
        __argomenti = New ReadOnlyCollection(Of String)(New String() {})
        __verbose = False
        __aggiornamento = New RF_runupd.__Upgrade
        Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings", False)
    End Sub

    ''' <summary>
    ''' Archivio zip: coppie nome della voce, file da metterci.
    ''' </summary>
    Private Sub Archivio(nome_file As String, ParamArray voci() As String)
        Using archivio As ZipArchive = ZipFile.Open(nome_file, ZipArchiveMode.Create)
            ' The entries come in pairs of entry name and source file; an odd count makes voci(i +
            ' 1) go out of range.
            For i As Integer = 0 To voci.Length - 1 Step 2
                archivio.CreateEntryFromFile(voci(i + 1), voci(i))
            Next
        End Using
    End Sub

    Private Function Comune(nome As String) As String
        Return Path.Combine(__cartella_common, nome)
    End Function

    Private Function Log() As String
        Return File.ReadAllText(Comune("__rel.log"))
    End Function

    Private Sub Installato(nome As String, versione As String)
        Directory.CreateDirectory(__cartella_common)
        ' The True argument lets the copy overwrite a file already installed.
        File.Copy(versione, Comune(nome), True)
    End Sub

    <Fact>
    Public Sub L_aggiornamento_scarica_estrae_e_installa_le_versioni_piu_nuove()
        Dim robot As String = Path.Combine(base, "robot")
        Directory.CreateDirectory(Path.Combine(robot, "bin"))
        Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Robot\General", "PathEXE", robot)
        Installato("RF_checker.dll", versione9)
        ' RF_checker.dll is older in the archive than the installed copy, while RF_runcheck.dll is
        ' newer.
        Archivio(Path.Combine(server_cartella, "RF_run-9-1-0-0.zip"), "RF_run.exe", eseguibile, "RF_checker.dll", versione1, "RF_runcheck.dll", versione9)

        Using server As New ServerLocale(server_cartella)
            ' The other application's archive is ignored, and only the matching one is downloaded.
            server.Elenco("Altro-9-9-0-0.zip", "RF_run-9-1-0-0.zip")
            __aggiornamento.server_download = server.indirizzo
            ' Inizia.Main runs the whole update program, reading the globals set above.
            Inizia.Main()
            Assert.Equal(New String() {"rel.txt", "RF_run-9-1-0-0.zip"}, server.richieste.ToArray())
        End Using

        Assert.True(File.Exists(Comune("7za.exe")))
        Assert.Equal("01000000", Versione(Comune("RF_runupd.exe")))
        Assert.Equal("01000000", Versione(Comune("RF_run.exe")))
        ' The older checker in the archive does not replace the installed version 9.
        Assert.Equal("09000000", Versione(Comune("RF_checker.dll")))
        Assert.Equal("09000000", Versione(Comune("RF_runcheck.dll")))
        ' aggiorna_solnora copied the newer RF_runcheck.dll into the registered program's bin
        ' folder.
        Assert.Equal("09000000", Versione(Path.Combine(robot, "bin", "RF_runcheck.dll")))
        ' The downloaded __rel.z archive is deleted after installing.
        Assert.False(File.Exists(Comune("__rel.z")))
        Dim testo As String = Log()
        ' The release number "09010000" comes from the archive name 9-1-0-0.
        Assert.Contains("upgrade disponibile ver.09010000", testo)
        Assert.Contains("avviato servizio RF_run...", testo)
        Assert.Contains("servizio completato.", testo)
    End Sub

    <Fact>
    Public Sub Un_aggiornamento_gia_scaricato_si_installa_all_avvio()
        Directory.CreateDirectory(__cartella_common)
        ' An archive already present as __rel.z is installed at start even though the list is
        ' empty.
        Archivio(Comune("__rel.z"), "RF_run.exe", eseguibile)
        Using server As New ServerLocale(server_cartella)
            server.Elenco()
            __aggiornamento.server_download = server.indirizzo
            Inizia.Main()
        End Using
        Assert.False(File.Exists(Comune("__rel.z")))
        Assert.Equal("01000000", Versione(Comune("RF_run.exe")))
        Assert.Contains("avvio installazione aggiornamento già scaricato", Log())
        ' With no registry entry, aggiorna_solnora only logs.
        Assert.Contains("gestionale non trovato.", Log())
    End Sub

    <Fact>
    Public Sub Senza_versioni_nuove_o_senza_server_non_si_installa_nulla()
        Installato("RF_checker.dll", versione9)
        Installato("RF_runcheck.dll", versione9)
        Archivio(Path.Combine(server_cartella, "RF_run-2-0-0-0.zip"), "RF_run.exe", eseguibile)
        Using server As New ServerLocale(server_cartella)
            server.Elenco("RF_run-2-0-0-0.zip")
            __aggiornamento.server_download = server.indirizzo
            Inizia.Main()
            Assert.Equal(New String() {"rel.txt"}, server.richieste.ToArray())
        End Using
        Assert.False(File.Exists(Comune("RF_run.exe")))

        File.Delete(Comune("__rel.log"))
        ' The port is opened and then closed so nothing listens there. The failed connection must
        ' be logged as ERRORE while the run still completes.
        Dim chiuso As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        chiuso.Start()
        __aggiornamento.server_download = "127.0.0.1:" & CType(chiuso.LocalEndpoint, Net.IPEndPoint).Port
        chiuso.Stop()
        Inizia.Main()
        Assert.Contains("ERRORE", Log())
        Assert.Contains("servizio completato.", Log())
        Assert.False(File.Exists(Comune("RF_run.exe")))
    End Sub

    <Fact>
    Public Sub Debug_rende_verboso_e_un_opzione_ignota_e_un_errore_di_sintassi()
        Assert.True(LeggiRigaComando(New ReadOnlyCollection(Of String)(New String() {"/DEBUG"})))
        Assert.True(__verbose)

        __verbose = False
        __argomenti = New ReadOnlyCollection(Of String)(New String() {"/ignota"})
        ' An unknown option is logged as a syntax error and nothing else runs, so the archive tool
        ' is never written.
        Inizia.Main()
        Assert.Contains("Errore nella sintassi della linea di comando.", Log())
        Assert.False(File.Exists(Comune("7za.exe")))
    End Sub

    <Fact>
    Public Sub Installa_copia_solo_una_versione_piu_nuova()
        Dim destinazione As String = Path.Combine(base, "installato.dll")
        ' An empty destination is copied. An older source leaves the file alone but still returns
        ' True, and a missing source returns False.
        Assert.True(InstallaFiles.Installa(versione9, destinazione))
        Assert.Equal("09000000", Versione(destinazione))
        Assert.True(InstallaFiles.Installa(versione1, destinazione))
        Assert.Equal("09000000", Versione(destinazione))
        Assert.False(InstallaFiles.Installa(Path.Combine(base, "manca.dll"), destinazione))
    End Sub

End Class
