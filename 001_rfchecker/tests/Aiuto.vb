Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Aiuti dei test: cartelle temporanee, registro, stand-in SCHTASKS e chiusura dei dialoghi.
''' </summary>
Module Aiuto

    ''' <summary>
    ''' This is the HKEY_CURRENT_USER path where the management programs are registered; Prepara
    ''' deletes it so each test starts with none.
    ''' </summary>
    Public Const chiave_gestionali As String = "Software\VB and VBA Program Settings"

    Function CartellaTemp() As String
        ' A GUID in "N" format makes every folder unique, so tests never share files.
        Dim cartella As String = Path.Combine(Path.GetTempPath(), "rfck_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(cartella)
        Return cartella
    End Function

    Function Argomenti(ParamArray valori() As String) As ReadOnlyCollection(Of String)
        Return New ReadOnlyCollection(Of String)(valori)
    End Function

    ''' <summary>
    ''' Stato iniziale del checker: cartella common nuova, elenco task vuoto, opzioni azzerate.
    ''' </summary>
    Function Prepara() As String
        ' Prepara overwrites the checker's module-level globals, which is why the assembly
        ' attribute above turns off parallel test runs.
        Dim base As String = CartellaTemp()
        __cartella_common = Path.Combine(base, "common")
        ' SCHTASKS_FILE points into the fresh folder, so Tasks() starts empty for every test.
        Environment.SetEnvironmentVariable("SCHTASKS_FILE", Path.Combine(base, "tasks.txt"))
        Dim stubs As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test output folder until some parent holds stubs\SCHTASKS. At the
        ' drive root GetDirectoryName returns Nothing and Path.Combine throws.
        Do Until File.Exists(Path.Combine(stubs, "stubs", "SCHTASKS"))
            stubs = Path.GetDirectoryName(stubs)
        Loop
        stubs = Path.Combine(stubs, "stubs")
        ' The stubs folder is put at the front of PATH only once per process, so repeated calls do
        ' not grow it.
        If Not Environment.GetEnvironmentVariable("PATH").Contains(stubs) Then
            Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        End If
        ' Every command-line flag is reset; __silenzioso True keeps error dialogs away unless a
        ' test sets it back to False.
        __install = False : __silenzioso = True : __registrazione = False : __autolog = False
        __sendlog = False : __verbose = False : __w10 = False : __linea_comando = String.Empty
        LogConsole.__log = Path.Combine(base, "test.log")
        __key_file_gestionale = "RF_check.dll"
        __programmi_gestionale = String.Empty
        __os_version = "6.1"
        __connessione_licenze = String.Empty
        ' A new RF_LicenzaForm is needed because every checker run closes lf at its end.
        lf = New RF_LicenzaForm
        ' Passing False means no exception when the key is already absent.
        Registry.CurrentUser.DeleteSubKeyTree(chiave_gestionali, False)
        Return base
    End Function

    Sub RegistraGestionale(nome As String, valore As String, percorso As String)
        ' Registry.SetValue creates any missing subkeys. The value name is the setting (PathEXE or
        ' PathARC) and the data is the folder.
        Registry.SetValue("HKEY_CURRENT_USER\" & chiave_gestionali & "\" & nome & "\General", valore, percorso)
    End Sub

    Function Tasks() As String
        Dim elenco As String = Environment.GetEnvironmentVariable("SCHTASKS_FILE")
        ' Returns an empty string when SCHTASKS has not yet written the file.
        Return If(File.Exists(elenco), File.ReadAllText(elenco), String.Empty)
    End Function

    Sub Schtasks(argomenti As String)
        ' Waiting for exit makes sure the task file is written before a test reads it.
        Using p As Process = Process.Start(New ProcessStartInfo("SCHTASKS", argomenti) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Esegue azione; ogni dialogo modale che si apre viene descritto e chiuso, o passato a gestore
    ''' fuori dal Tick, perche' un dialogo aperto dentro il Tick ferma il timer.
    ''' Restituisce le descrizioni: tipo|titolo|testo.
    ''' </summary>
    Function Chiudendo(azione As Action, Optional gestore As Action(Of Form) = Nothing) As List(Of String)
        Dim visti As New List(Of String)
        ' The timer keeps ticking while a dialog stays open; without this set, the same dialog
        ' would be recorded and acted on again at every tick.
        Dim in_corso As New HashSet(Of Form)
        ' A Windows Forms Timer ticks through the message loop, and the modal dialogs opened
        ' inside azione keep that loop running.
        Dim orologio As New Timer With {.Interval = 150}
        AddHandler orologio.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' Skips Inizia, which closes itself, and skips hidden or non-modal forms, such
                    ' as lf shown with Show under /verbose.
                    If TypeOf f Is Inizia OrElse Not f.Visible OrElse Not f.Modal OrElse in_corso.Contains(f) Then Continue For
                    in_corso.Add(f)
                    If TypeOf f Is RF_LicenzaForm Then
                        Dim licenza As RF_LicenzaForm = CType(f, RF_LicenzaForm)
                        ' The description carries the title, the message text and whether the
                        ' Visto check box is enabled; tests compare against this exact format.
                        visti.Add("RF_LicenzaForm|" & f.Text & "|" & licenza.RichTextBox1.Text & "|visto abilitato " & licenza.VistoCheckBox.Enabled)
                    Else
                        ' Other dialogs are read by reflection on a private field named
                        ' msgbox_text; a form without it gives an empty text part.
                        Dim testo As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        visti.Add(f.GetType.Name & "|" & f.Text & "|" & If(testo Is Nothing, String.Empty, CStr(testo.GetValue(f))))
                    End If
                    If gestore IsNot Nothing AndAlso TypeOf f Is __CodiceAccesso Then
                        Dim modulo As Form = f
                        ' gestore receives the registration dialog and must close it itself.
                        f.BeginInvoke(Sub() gestore(modulo))
                    ElseIf TypeOf f Is RF_LicenzaForm Then
                        ' Clicks Button1 instead of calling Close, which runs the dialog's own
                        ' handling for it (TestLicenza shows the dialog is then hidden).
                        CType(f, RF_LicenzaForm).Button1.PerformClick()
                    Else
                        f.Close()
                    End If
                Next
            End Sub
        orologio.Start()
        Try
            ' If azione throws, the timer is still stopped and disposed before the exception
            ' propagates.
            azione()
        Finally
            orologio.Stop()
            orologio.Dispose()
        End Try
        Return visti
    End Function

End Module
