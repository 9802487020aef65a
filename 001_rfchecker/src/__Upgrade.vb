Imports System.IO

''' <summary>
''' Finds and installs newer releases. ScaricaElencoVersioni fetches the release list into
''' file_versioni, ScaricaRelease reads it and can download and unpack a newer build into
''' file_upgrade, and VerificaPresenzaUpgrade offers to launch that file. The instance properties
''' carry the paths and KeyCrypt between these calls.
''' </summary>
Public Class __Upgrade

    ''' <summary>
    ''' Positions of the five dash-separated fields in a release file name, the name first and then
    ''' the four version parts, in the order ScaricaRelease splits them.
    ''' </summary>
    Enum release As Integer
        nome = 0
        major = 1
        minor = 2
        build = 3
        privat = 4
    End Enum

    Sub New()

    End Sub

    ''' <summary>
    ''' Property initializers run before this body, so file_versioni and file_upgrade start from
    ''' their default names and become full paths inside DirectoryAggiornamenti. An empty
    ''' StringaRicerca keeps the default, which matches every name. With the parameterless
    ''' constructor, both names stay relative to the current directory.
    ''' </summary>
    Sub New(ByVal DirectoryAggiornamenti As String, Optional ByVal StringaRicerca As String = "")
        If StringaRicerca <> String.Empty Then _
            stringa_ricerca = StringaRicerca
        directory_aggiornamenti = DirectoryAggiornamenti
        'aggiorna nome file con il path della directory
        file_versioni = Path.Combine(directory_aggiornamenti, file_versioni)
        file_upgrade = Path.Combine(directory_aggiornamenti, file_upgrade)
    End Sub

    Private WithEvents W As New System.Net.WebClient

    Public Property KeyCrypt As String = String.Empty
    Public Property directory_aggiornamenti As String = String.Empty
    Public Property stringa_ricerca As String = String.Empty

    Public Property nome_applicazione As String = My.Application.Info.AssemblyName & ".exe"
    Public Property file_versioni As String = "__rel.dat"
    Public Property file_upgrade As String = "__upgrade.exe"
    Public Property server_download As String = "www.software-updates.example"

    ''' <summary>
    ''' Overwrites file_versioni with the list from server_download and returns True only when the
    ''' download completes without an exception.
    ''' </summary>
    Public Function ScaricaElencoVersioni(Optional ByVal silenzioso As Boolean = True) As Boolean
        Dim _trovato As Boolean = False
        Try
            Using _down As New System.Net.WebClient
                Dim _uri As New Uri("https://" & server_download & "/download/rel.txt")
                _down.DownloadFile(_uri, file_versioni)
            End Using
            _trovato = True
        Catch er As Exception
            If Not silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return _trovato
    End Function

    ''' <summary>
    ''' Gives the product version of nome_applicazione as dash-separated parts, e.g. 1-2-10-0, or an
    ''' empty string on error.
    ''' </summary>
    Public Function ReleaseCorrente() As String
        Dim _release_info As String = String.Empty
        Try
            Dim _fi As FileVersionInfo = FileVersionInfo.GetVersionInfo(nome_applicazione)
            _release_info = _fi.ProductMajorPart.ToString & "-" & _fi.ProductMinorPart.ToString & "-" & _fi.ProductBuildPart.ToString & "-" & _fi.ProductPrivatePart.ToString
        Catch er As Exception
            If Not __silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return _release_info
    End Function

    ''' <summary>
    ''' Without esegui_download, returns the first listed release newer than the application; with
    ''' it, downloads, extracts and renames that release into file_upgrade. The release comes back
    ''' as an eight-digit string, or an empty string when none is found or on error.
    ''' </summary>
    Public Function ScaricaRelease(Optional ByVal esegui_download As Boolean = False, Optional ByVal silenzioso As Boolean = True) As String
        Dim _release_trovata As String = String.Empty
        Try
            Dim _elenco_release() As String = IO.File.ReadAllLines(file_versioni)
            Dim _fi As FileVersionInfo = FileVersionInfo.GetVersionInfo(nome_applicazione)
            Dim _rel_controllo As String = _fi.ProductMajorPart.ToString("00") & _fi.ProductMinorPart.ToString("00") & _fi.ProductBuildPart.ToString("00") & _fi.ProductPrivatePart.ToString("00")
            Dim _release_upgrade As String = String.Empty
            If IO.File.Exists(file_upgrade) Then
                _fi = FileVersionInfo.GetVersionInfo(file_upgrade)
                _release_upgrade = _fi.ProductMajorPart.ToString("00") & _fi.ProductMinorPart.ToString("00") & _fi.ProductBuildPart.ToString("00") & _fi.ProductPrivatePart.ToString("00")
            End If
            For Each ln_crypt As String In _elenco_release
                ' Each line is decrypted with KeyCrypt and taken as a file name of the form
                ' name-major-minor-build-private plus an extension.
                Dim ln As String = crypt.RijndaelDecrypt(KeyCrypt, crypt.ToByte2(ln_crypt))
                Dim _sp() As String = Split(IO.Path.GetFileNameWithoutExtension(ln), "-")
                ' Lines that do not split into exactly five parts are skipped.
                If _sp.Length = 5 Then
                    ' The name part must contain stringa_ricerca, ignoring letter case.
                    If LCase(_sp(0)).Contains(LCase(stringa_ricerca)) Then
                        Dim _rel_sorgente As String = _sp(1).PadLeft(2, "0"c) & _sp(2).PadLeft(2, "0"c) & _sp(3).PadLeft(2, "0"c) & _sp(4).PadLeft(2, "0"c)
                        If _rel_sorgente > _rel_controllo Then
                            ' List order decides the result: the first newer entry is returned,
                            ' not necessarily the highest one.
                            If Not esegui_download Then
                                _release_trovata = _rel_sorgente
                                Exit Try
                            End If
                            'scarica
                            Dim _local_file As String = Path.Combine(directory_aggiornamenti, ln)
                            ' The previous file_upgrade is removed before downloading, so if the
                            ' archive does not yield the expected exe, none remains afterwards.
                            IO.File.Delete(file_upgrade)
                            Dim _uri As New Uri("https://" & server_download & "/download/" & ln)
                            W.DownloadFile(_uri, _local_file)
                            'estrai
                            Dim _cmd As String = ControlChars.Quote & Path.Combine(__cartella_common, "7za.exe") & ControlChars.Quote & " e " & ControlChars.Quote & _local_file & ControlChars.Quote & " -y -o" & ControlChars.Quote & directory_aggiornamenti & ControlChars.Quote
                            ' 7za e extracts without folder structure into
                            ' directory_aggiornamenti, -y answers yes to any prompt, and Shell
                            ' waits for it to finish before the rename check.
                            Shell(_cmd, AppWinStyle.MinimizedNoFocus, True)
                            'rinomina
                            Dim _file_upgrade_tmp As String = Path.Combine(directory_aggiornamenti, _sp(0) & ".exe")
                            If IO.File.Exists(_file_upgrade_tmp) Then
                                IO.File.Delete(file_upgrade)
                                IO.File.Move(_file_upgrade_tmp, file_upgrade)
                                _release_trovata = _rel_sorgente
                                Exit Try
                            End If
                        End If
                    End If
                End If
            Next
        Catch er As Exception
            If Not silenzioso Then
                __RF_errore.Show(er)
            End If
        End Try
        Return _release_trovata
    End Function

    ''' <summary>
    ''' Compares the version of file_upgrade with that of the running application's exe. When the
    ''' file is newer and the user agrees, launches it and returns True so the caller can close the
    ''' application; otherwise returns False, including when the launch fails.
    ''' </summary>
    Public Function VerificaPresenzaUpgrade() As Boolean
        Dim _installazione As Boolean = False
        Try
            If System.IO.File.Exists(file_upgrade) Then
                Dim _fi As FileVersionInfo = FileVersionInfo.GetVersionInfo(file_upgrade)
                Dim _release_upgrade As String = _fi.ProductMajorPart.ToString("00") & _fi.ProductMinorPart.ToString("00") & _fi.ProductBuildPart.ToString("00") & _fi.ProductPrivatePart.ToString("00")
                _fi = FileVersionInfo.GetVersionInfo(My.Application.Info.AssemblyName & ".exe")
                Dim _release_app As String = _fi.ProductMajorPart.ToString("00") & _fi.ProductMinorPart.ToString("00") & _fi.ProductBuildPart.ToString("00") & _fi.ProductPrivatePart.ToString("00")
                If _release_upgrade > _release_app AndAlso MessageBox.Show("Una nuova versione è disponibile per l'installazione." & Environment.NewLine & Environment.NewLine & "Vuoi aggiornare ora l'applicazione ? ", "Aggiornamento applicazione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    MessageBox.Show("L'applicazione verrà chiusa e sarà avviato il processo di aggiornamento." & Environment.NewLine & Environment.NewLine, "Aggiornamento applicazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Try
                        Process.Start(file_upgrade)
                        _installazione = True
                    Catch er As Exception
                        MessageBox.Show(er.Message, "Aggiornamento applicazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                End If
            End If
        Catch er_agg As Exception
            Dim er As New RF_Errore(er_agg)
        End Try
        Return _installazione
    End Function

End Class
