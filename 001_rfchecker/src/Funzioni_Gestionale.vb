' Works out which of two installed programs is present from per-user registry settings, then
' records registrations and history rows in a SQL Server licensing database and shows licence or
' expiry messages. CercaPresenzaSolnora must run before the database routines, because it fills
' the module-level values __tipo_gestionale, __gestionale, __archivi_gestionale,
' __programmi_gestionale and __key_file_gestionale, and __gestionale is written into each Prodotto
' column. Gestionale_Machine either inserts a Gestionale row for an unregistered machine, or
' evaluates the already-loaded __gest record and shows at most one message; it then calls
' AggiornaGestionale and __gest.scrivi. Each routine catches its own exceptions, logs them through
' LogConsole and shows __RF_errore unless __silenzioso is set.
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.Win32

Module Funzioni_Gestionale

#Region "Enumerativi"
    ''' <summary>
    ''' Nessuno is the value before detection and when no key is found; CercaPresenzaSolnora returns
    ''' True for either other member.
    ''' </summary>
    Public Enum TipoGestionale
        Nessuno
        Robot
        eBridge
    End Enum
#End Region 'Enumerativi


    ''' <summary>
    ''' The Robot key is checked first, and the second key is read only when Robot has no PathARC
    ''' value, so Robot wins if both exist. PathARC alone decides whether a program is found; a
    ''' missing PathEXE leaves __programmi_gestionale unchanged.
    ''' </summary>
    Public Function CercaPresenzaSolnora() As Boolean

        Dim ChiavePadre As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings"
        Dim valore As String = String.Empty

        ' Reset first so that missing keys, or an exception before any key is read, yield Nessuno
        ' and a False result.
        __tipo_gestionale = TipoGestionale.Nessuno

        Try
            Dim keycheck As String = String.Empty
            Dim val_conn As Object = Nothing

            'cerca chiave Robot
            keycheck = ChiavePadre & "\Robot\General"
            valore = "PathARC"
            ' The default argument is Nothing, so a missing key and a missing value both come back
            ' as Nothing and fail the test below.
            val_conn = Registry.GetValue(keycheck, valore, Nothing)
            If Not val_conn Is Nothing Then
                __archivi_gestionale = val_conn.ToString
                __tipo_gestionale = TipoGestionale.Robot

                valore = "PathEXE"
                val_conn = Registry.GetValue(keycheck, valore, Nothing)
                If Not val_conn Is Nothing Then
                    __programmi_gestionale = val_conn.ToString
                End If

            Else

                'cerca chiave eBridge
                keycheck = ChiavePadre & "\BridgeForWindows\General"
                valore = "PathARC"
                val_conn = Registry.GetValue(keycheck, valore, Nothing)
                If Not val_conn Is Nothing Then
                    __archivi_gestionale = val_conn.ToString
                    __tipo_gestionale = TipoGestionale.eBridge

                    valore = "PathEXE"
                    val_conn = Registry.GetValue(keycheck, valore, Nothing)
                    If Not val_conn Is Nothing Then
                        __programmi_gestionale = val_conn.ToString
                    End If
                End If

            End If

            ' "n.d." remains when neither key supplied PathARC.
            __gestionale = "n.d."
            Select Case __tipo_gestionale
                Case TipoGestionale.eBridge
                    __gestionale = "eBridge"

                Case TipoGestionale.Robot
                    __gestionale = "Robot Evolution"
                    ' Only the Robot branch changes the key file path: it places the current name
                    ' under bin in the program folder. For example, folder C:\P and name k.key
                    ' give C:\P\bin\k.key. With the eBridge branch the name is left as it was.
                    __key_file_gestionale = System.IO.Path.Combine(__programmi_gestionale, _
                                                                   "bin\" & __key_file_gestionale)

            End Select

        Catch ex As Exception

            ' After an exception the return value still reflects any type set before the failure,
            ' so a partial Robot read can still return True.
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & _
                            ex.Message.ToString & Environment.NewLine & Environment.NewLine & _
                            ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

            If Not __silenzioso Then
                __RF_errore.Show(ex)
            End If

        End Try

Fine:   Return (__tipo_gestionale <> TipoGestionale.Nessuno)
    End Function

    ''' <summary>
    ''' Appends one new Storico row on each call, with no duplicate check. All values travel as SQL
    ''' parameters rather than being concatenated into the statement text.
    ''' </summary>
    Public Sub ID_Storico_Gestionale(Optional ByVal messaggio As String = "")
        Try

            ' Disposal by Using also closes the connection when Open or ExecuteNonQuery throws;
            ' the exception then reaches the Catch below.
            Using cn As New SqlConnection(__connessione_licenze)
                Dim cmd As SqlCommand
                Dim sql_str As String

                sql_str = String.Empty
                sql_str = sql_str & "INSERT INTO Storico ("
                sql_str = sql_str & "[Codice], "
                sql_str = sql_str & "[Cliente], "
                sql_str = sql_str & "[CodiceMacchina], "
                sql_str = sql_str & "[Prodotto], "
                sql_str = sql_str & "[Messaggio], "
                sql_str = sql_str & "[Data], "
                sql_str = sql_str & "[Ora], "
                sql_str = sql_str & "[Utente], "
                sql_str = sql_str & "[UtentePC], "
                sql_str = sql_str & "[NomePC], "
                sql_str = sql_str & "[SO] "
                sql_str = sql_str & " ) VALUES ("
                sql_str = sql_str & "@Codice, "
                sql_str = sql_str & "@Cliente, "
                sql_str = sql_str & "@CodiceMacchina, "
                sql_str = sql_str & "@Prodotto, "
                sql_str = sql_str & "@Messaggio, "
                sql_str = sql_str & "@Data, "
                sql_str = sql_str & "@Ora, "
                sql_str = sql_str & "@Utente, "
                sql_str = sql_str & "@UtentePC, "
                sql_str = sql_str & "@NomePC, "
                sql_str = sql_str & "@SO "
                sql_str = sql_str & " ) "

                cmd = New SqlCommand(sql_str, cn)
                With cmd.Parameters

                    ' Codice and Cliente both receive __gest.Codice.
                    .AddWithValue("@Codice", __gest.Codice)
                    .AddWithValue("@Cliente", __gest.Codice)
                    .AddWithValue("@CodiceMacchina", __MAC)
                    .AddWithValue("@Prodotto", __gestionale)
                    .AddWithValue("@Messaggio", messaggio)
                    ' Data receives the full current DateTime and Ora a separate 24-hour text such
                    ' as 14:05:09.
                    .AddWithValue("@Data", Now)
                    .AddWithValue("@Ora", Now().ToString("HH:mm:ss"))
                    ' Utente is the literal prefix checker_ followed by __release_checker
                    ' converted to text.
                    .AddWithValue("@Utente", "checker_" & __release_checker)
                    .AddWithValue("@UtentePC", Environment.UserName)
                    .AddWithValue("@NomePC", My.Computer.Name)
                    ' OS full name, platform and version are joined with single spaces into one
                    ' text value.
                    .AddWithValue("@SO", My.Computer.Info.OSFullName & " " & _
                                    My.Computer.Info.OSPlatform & " " & My.Computer.Info.OSVersion)

                End With

                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Close()

            End Using

        Catch ex As Exception

            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & _
                            ex.Message.ToString & Environment.NewLine & Environment.NewLine & _
                            ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

            If Not __silenzioso Then
                __RF_errore.Show(ex)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns the CurrentVersion text of the Windows NT key. It returns String.Empty when the
    ''' value is absent (passed default) and when the read throws (initial value).
    ''' </summary>
    Public Function Versione_OS() As String
        Dim chiave As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        Dim nome As String = "CurrentVersion"
        Dim valore As String = String.Empty

        Try
            valore = CStr(Registry.GetValue(chiave, nome, String.Empty))

        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & _
                            ex.Message.ToString & Environment.NewLine & Environment.NewLine & _
                            ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

            If Not __silenzioso Then
                __RF_errore.Show(ex)
            End If

        End Try

        Return valore
    End Function

    ''' <summary>
    ''' The Boolean result means only that no exception occurred. It is True after registering,
    ''' after the registration notice and after a disabled check. Whether the program may be used is
    ''' left in __gestionale_abilitato.
    ''' </summary>
    Public Function Gestionale_Machine() As Boolean
        Dim ris_funz As Boolean = False

        Try
            ' A machine counts as unregistered only when __gest has no loaded rows and an empty
            ' code. Rows with an empty code, or a code without rows, take the evaluation branch.
            If __gest.dt.Rows.Count = 0 AndAlso __gest.Codice = String.Empty Then
                'deve registrarsi
                '------------------------------------------
                If __connessione_licenze <> String.Empty Then
                    Using cn As New SqlConnection(__connessione_licenze)
                        Dim cmd As SqlCommand
                        Dim sql_str As String

                        sql_str = String.Empty
                        sql_str = sql_str & "INSERT INTO Gestionale ("
                        sql_str = sql_str & "[CodiceMacchina], "
                        sql_str = sql_str & "[Codice], "
                        sql_str = sql_str & "[Cliente], "
                        sql_str = sql_str & "[Data], "
                        sql_str = sql_str & "[Ora], "
                        sql_str = sql_str & "[Scadenza1], "
                        sql_str = sql_str & "[Scadenza2], "
                        sql_str = sql_str & "[Prodotto], "
                        sql_str = sql_str & "[UtentePC], "
                        sql_str = sql_str & "[NomePC], "
                        sql_str = sql_str & "[Versione], "
                        sql_str = sql_str & "[SO] "
                        sql_str = sql_str & " ) VALUES ("
                        sql_str = sql_str & "@CodiceMacchina, "
                        sql_str = sql_str & "@Codice, "
                        sql_str = sql_str & "@Cliente, "
                        sql_str = sql_str & "@Data, "
                        sql_str = sql_str & "@Ora, "
                        sql_str = sql_str & "@Scadenza1, "
                        sql_str = sql_str & "@Scadenza2, "
                        sql_str = sql_str & "@Prodotto, "
                        sql_str = sql_str & "@UtentePC, "
                        sql_str = sql_str & "@NomePC, "
                        sql_str = sql_str & "@Versione, "
                        sql_str = sql_str & "@SO "
                        sql_str = sql_str & " ) "

                        cmd = New SqlCommand(sql_str, cn)
                        With cmd.Parameters
                            .AddWithValue("@CodiceMacchina", __MAC)
                            .AddWithValue("@Codice", __gest.Codice)
                            .AddWithValue("@Cliente", __gest.Codice)
                            ' Dates are stored as text in the current culture's short format. The
                            ' two deadlines fall on day 30 and day 60 after registration.
                            .AddWithValue("@Data", Now.ToShortDateString)
                            .AddWithValue("@Ora", Now.ToString("HH:mm"))
                            .AddWithValue("@Scadenza1", Now.AddDays(30).ToShortDateString)
                            .AddWithValue("@Scadenza2", Now.AddDays(60).ToShortDateString)
                            .AddWithValue("@Prodotto", __gestionale)
                            .AddWithValue("@UtentePC", Environment.UserName)
                            .AddWithValue("@NomePC", My.Computer.Name)
                            .AddWithValue("@Versione", __release_checker.ToString())
                            .AddWithValue("@SO", My.Computer.Info.OSFullName & " " & _
                                            My.Computer.Info.OSPlatform & " " & My.Computer.Info.OSVersion)
                        End With

                        cn.Open()
                        cmd.ExecuteNonQuery()
                        cn.Close()

                    End Using

                Else
                    System.Windows.Forms.MessageBox.Show(Environment.NewLine & "ATTENZIONE !" & _
                                                        Environment.NewLine & Environment.NewLine & _
                                                        "E' necessario effettuare la registrazione utente." & _
                                                        Environment.NewLine, _
                                                        "Configurazione.", System.Windows.Forms.MessageBoxButtons.OK, _
                                                        System.Windows.Forms.MessageBoxIcon.Information)
                End If
            Else

                ' Both the machine flag and the licence flag must be true; the branches below can
                ' still clear it.
                __gestionale_abilitato = __gest.Abilitato And __gest.LicenzaAbilitata

                Dim msg_vis As String = String.Empty
                Dim visto As Boolean = True

                ' Only one message is chosen, in this priority: disabled machine or licence,
                ' expired machine second deadline, expired licence second deadline, then the
                ' first-deadline messages. Second-stage matches force an unacknowledgeable message
                ' and disable the program.
                If Not __gestionale_abilitato Then
                    'non abilitato
                    msg_vis = "Postazione/licenza non abilitata. Contattare l'assistenza."
                    visto = False

                ElseIf IsDate(__gest.scadenza2) AndAlso __gest.scadenza2 <= Now AndAlso _
                    __gest.Messaggio2 <> String.Empty Then
                    msg_vis = __gest.Messaggio2
                    'non cancellabile
                    visto = False
                    __gestionale_abilitato = False

                ElseIf IsDate(__gest.ScadLic2) AndAlso __gest.ScadLic2 <= Now AndAlso _
                    __gest.MsgLic2 <> String.Empty Then
                    msg_vis = __gest.MsgLic2
                    'non cancellabile
                    visto = False
                    __gestionale_abilitato = False

                Else
                    ' The machine first-deadline message is skipped once Visto1 is set. The
                    ' licence first-deadline message has no such check and reappears on each run
                    ' until its date condition stops holding.
                    If Not __gest.Visto1 AndAlso _
                        IsDate(__gest.scadenza1) AndAlso __gest.scadenza1 <= Now AndAlso _
                        __gest.Messaggio1 <> String.Empty Then
                        msg_vis = __gest.Messaggio1

                    ElseIf IsDate(__gest.ScadLic1) AndAlso __gest.ScadLic1 <= Now AndAlso _
                        __gest.MsgLic1 <> String.Empty Then
                        msg_vis = __gest.MsgLic1

                    End If

                End If

                If msg_vis <> String.Empty Then

                    ' The line is added to the current form's list before that list is copied, so
                    ' the new form shows it along with the earlier entries.
                    lf.add("comunicazioni...", CType(-1, RF_LicenzaForm.index_immagine))

                    ' The items are copied into a detached ListView because the current form is
                    ' closed and replaced below. Each item is cloned, and its subitems are added
                    ' again with their text, colours and font, before the copy is passed on
                    ' through listview_sorgente.
                    Dim lst As New ListView
                    For Each itm As ListViewItem In lf.ListView1.Items
                        Dim itm2 As ListViewItem = itm.Clone

                        For Each sitm As ListViewItem.ListViewSubItem In itm.SubItems
                            itm2.SubItems.Add(New ListViewItem.ListViewSubItem(itm2, sitm.Text, sitm.ForeColor, sitm.BackColor, sitm.Font))
                        Next

                        lst.Items.Add(itm2)
                    Next

                    lf.Close()
                    ' From here lf refers to the new form. AggiornaGestionale later reads its
                    ' VistoCheckBox, so it must run after this dialog has closed.
                    lf = New RF_LicenzaForm

                    lf.titolo = "Robot Evolution: connessione ai servizi."
                    lf.release = __release_checker
                    lf.codice_cliente = __gest.Codice
                    lf.testo = msg_vis
                    lf.listview_sorgente = lst
                    ' A disabled, unchecked box keeps blocking messages from being marked as seen.
                    If Not visto Then
                        lf.visto = False
                        lf.VistoCheckBox.Enabled = False
                    Else
                        lf.visto = __gest.Visto1
                    End If
                    lf.ShowDialog()
                End If

                ' Runs whether or not a message was shown, then persists __gest.
                AggiornaGestionale()
                __gest.scrivi()
            End If

            ris_funz = True

        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & _
                            ex.Message.ToString & Environment.NewLine & Environment.NewLine & _
                            ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

            If Not __silenzioso Then
                __RF_errore.Show(ex)
            End If

        End Try

Fine:   Return ris_funz

    End Function

    ''' <summary>
    ''' Updates every Gestionale row that matches this machine code, Windows user and computer name.
    ''' If no row matches, the update simply affects nothing. Versione is always refreshed.
    ''' </summary>
    Private Sub AggiornaGestionale()
        Try
            Using cn As New SqlConnection(__connessione_licenze)
                Dim cmd As SqlCommand
                Dim sql_str As String

                sql_str = String.Empty
                sql_str = sql_str & "update Gestionale set " & _
                            "Versione = @Versione "
                ' The dialog's checkbox only ever sets Visto1 to 1. Leaving it unchecked keeps the
                ' stored value, so a flag that is already set is never cleared here. lf must hold
                ' a form instance when this runs.
                If lf.VistoCheckBox.Checked Then
                    sql_str = sql_str & ", Visto1 = 1 "
                End If
                sql_str = sql_str & "where CodiceMacchina = @CodiceMacchina " & _
                            "and   UtentePC = @UtentePC " & _
                            "and   NomePC   = @NomePC"

                cmd = New SqlCommand(sql_str, cn)
                With cmd.Parameters
                    .AddWithValue("@Versione", __release_checker.ToString())
                    .AddWithValue("@CodiceMacchina", __MAC)
                    .AddWithValue("@UtentePC", Environment.UserName())
                    .AddWithValue("@NomePC", My.Computer.Name)
                End With
                cn.Open()
                cmd.ExecuteNonQuery()
                cn.Close()

            End Using

        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & _
                            ex.Message.ToString & Environment.NewLine & Environment.NewLine & _
                            ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

            If Not __silenzioso Then
                __RF_errore.Show(ex)
            End If

        End Try

    End Sub

End Module
