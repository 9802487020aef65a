' Holds process-wide state as public module fields, so all parts of the program read and write the
' same values without passing them around. Paths are derived from the executable's folder at
' initialization, and the encryption, licensing, error and network helper objects are created once
' here for any caller to reuse.
Option Strict On
Option Explicit On

Module VariabiliApplicazione

    'variabili x RF_commander
    Public __gest As __KeyGestionale
    'variabili x gestione primo avvio
    Public __nome_assembly As String = String.Empty
    Public __nome_applicazione As String = String.Empty
    Public __versione As String = String.Empty
    Public __release_checker As String = String.Empty
    Public __connessione_licenze As String = String.Empty
    ''' <summary>
    ''' Module fields initialize in declaration order, so this must stay above the Combine calls
    ''' that build paths from it.
    ''' </summary>
    Public __cartella_corrente As String = My.Application.Info.DirectoryPath
    Public __localdata As String = String.Empty
    Public __settaggi As String = String.Empty
    Public __cartella_upgrade As String = String.Empty
    'variabili per gestionale
    Public __tipo_gestionale As TipoGestionale = TipoGestionale.Nessuno
    Public __archivi_gestionale As String = String.Empty
    Public __programmi_gestionale As String = String.Empty
    Public __gestionale_abilitato As Boolean = True
    'variabili per internal check
    Public __seasoft_presenza As Boolean = False
    Public __seasoft_bin As Boolean = False
    'variabili non piu' usate, mantenute x non dover ricompilare tutti gli assembly gestionali
    Public __gestionale As String = "n.d."
    Public __vecchiacartella_checker As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\rf_checker"
    ''' <summary>
    ''' If CommonProgramFiles is unset, GetEnvironmentVariable returns Nothing, which VB
    ''' concatenation treats as empty, leaving only the relative suffix.
    ''' </summary>
    Public __cartella_common As String = Environment.GetEnvironmentVariable("CommonProgramFiles") & "\RF\rf_checker"
    Public __dll_checker As String = IO.Path.Combine(__cartella_corrente, "RF_checker.dll")
    Public __rfrun_exe As String = IO.Path.Combine(__cartella_corrente, "RF_run.exe")
    Public __runupd_exe As String = "RF_runupd.exe"
    Public __key_file_gestionale As String = "RF_check.dll"
    Public __dll_file_avvio As String = IO.Path.Combine(__cartella_corrente, "__start.dat")
    Public __dll_nome As String = String.Empty
    Public __cTab As String = "§"
    Public __notify As String = String.Empty
    ''' <summary>
    ''' GetTempFileName creates an empty temporary file on disk when the module initializes and
    ''' returns its path.
    ''' </summary>
    Public __lista_server As String = My.Computer.FileSystem.GetTempFileName
    Public timeout_connessione As Integer = 10
    Public crypt As New RF_Crypt()
    Public __MAC As String = String.Empty
    Public __RF_licenza As New __GestioneLicenza()
    Public __RF_errore As New RF_Errore()
    Public __lan As New RF_LAN
    Public __internet As Boolean = False
    Public __os_version As String = String.Empty
    Public lf As New RF_LicenzaForm()
    Public __separatore As String = "*****************************************************************"

End Module
