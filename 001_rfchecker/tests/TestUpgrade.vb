Imports System.IO.Compression

Public Class TestUpgrade

    <Fact>
    Public Sub ScaricaRelease_installa_solo_l_archivio_piu_nuovo_dell_applicazione()
        Dim base As String = Prepara()
        Directory.CreateDirectory(__cartella_common)
        ' The archive tool has to sit in the common folder before a release is downloaded and
        ' installed.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "7za.exe"), Path.Combine(__cartella_common, "7za.exe"))
        Dim cartella_server As String = CartellaTemp()
        ' The archive holds this test's assembly under RF_run.exe; the release number comes only
        ' from the archive name.
        Using archivio As ZipArchive = ZipFile.Open(Path.Combine(cartella_server, "RF_run-2-0-0-0.zip"), ZipArchiveMode.Create)
            archivio.CreateEntryFromFile(GetType(RF_start).Assembly.Location, "RF_run.exe")
        End Using
        Dim applicazione As String = GetType(RF_start).Assembly.Location

        Using server As New ServerLocale(cartella_server)
            ' Of an older release, another application's newer archive and a newer one, only
            ' "RF_run-2-0-0-0.zip" is fetched, and its name gives "02000000".
            server.Elenco("RF_run-0-9-0-0.zip", "Altro-3-0-0-0.zip", "RF_run-2-0-0-0.zip")
            Dim upgrade As New __Upgrade(base, "RF_run") With {.server_download = server.indirizzo, .nome_applicazione = applicazione}

            Assert.False(upgrade.VerificaPresenzaUpgrade())
            ' The current release is read from nome_applicazione, with parts separated by dashes.
            Assert.Equal("1-0-0-0", upgrade.ReleaseCorrente())
            Assert.True(upgrade.ScaricaElencoVersioni())
            Assert.Equal("02000000", upgrade.ScaricaRelease(True))
            Assert.Equal(New String() {"rel.txt", "RF_run-2-0-0-0.zip"}, server.richieste.ToArray())
            Assert.True(File.Exists(Path.Combine(base, "__upgrade.exe")))

            ' When only an older release is listed, ScaricaRelease returns an empty string.
            server.Elenco("RF_run-0-9-0-0.zip")
            Assert.True(upgrade.ScaricaElencoVersioni())
            Assert.Equal(String.Empty, upgrade.ScaricaRelease(True))
        End Using
    End Sub

End Class
