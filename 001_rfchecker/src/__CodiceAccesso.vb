Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
''' <summary>
''' Form that links a customer code to the Gestionale row identified by this machine's __MAC value,
''' computer name and Windows user name. On load, and on Reset, CercaCodici reads that row into the
''' text boxes and sets esistente. OK then runs SalvaCodici, which updates the matching row or, when
''' none matches, inserts one through CreaPosizione. The query and the update use the same
''' three-column filter, and esistente decides whether anything is written. Database errors are
''' logged rather than shown, except that a failed insert produces a message.
''' </summary>
Public Class __CodiceAccesso

    Public Property codice_cliente As String = String.Empty
    Public Property codice_PIN As String = String.Empty
    ''' <summary>
    ''' True only when the looked-up row has a Cliente greater than zero; while it is True,
    ''' SalvaCodici writes nothing and reports the activation as already done.
    ''' </summary>
    Public Property esistente As Boolean = False

    ''' <summary>
    ''' Holds the result of the last lookup; CercaCodici replaces it on every run, and only its
    ''' first row is read.
    ''' </summary>
    Private dt As New DataTable

    Private Sub __CodiceAccesso_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & "  [" & VariabiliApplicazione.__release_checker & "]"

        CercaCodici()
    End Sub

    ''' <summary>
    ''' Copies the stored codes into the text boxes. It runs after a lookup and after a failed
    ''' insert, so after a failure the customer box shows the code just typed, while the PIN box
    ''' shows codice_PIN as last set.
    ''' </summary>
    Private Sub inizializza()
        ClienteTextBox.Text = codice_cliente
        PINTextBox.Text = codice_PIN

        ClienteTextBox.Focus()
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click

        ' Logs the typed code before saving, so attempts that later fail are logged as well.
        LogConsole.log("registrazione utente : " & ClienteTextBox.Text)

        SalvaCodici()

    End Sub

    Private Sub CercaCodici()

        ' Both codes are cleared first, but esistente is not, so when no row matches it keeps the
        ' value from any earlier lookup.
        codice_cliente = String.Empty
        codice_PIN = String.Empty

        Try

            dt = New DataTable
            Using db_connection As New SqlConnection(VariabiliApplicazione.__connessione_licenze)

                Dim command As SqlCommand = Nothing
                Dim reader As SqlDataReader = Nothing


                Dim sql As String = String.Empty

                sql &= "SELECT * "
                sql &= "from Gestionale "
                sql &= "where [CodiceMacchina] = @CodiceMacchina "
                sql &= "and   [NomePC]         = @NomePC "
                sql &= "and   [UtentePC]       = @UtentePC "

                command = New SqlCommand(sql, db_connection)
                ' These three values form the record's key, and SalvaCodici's UPDATE filters on
                ' the same three, so the two must stay in step.
                command.Parameters.AddWithValue("@CodiceMacchina", VariabiliApplicazione.__MAC)
                command.Parameters.AddWithValue("@NomePC", My.Computer.Name)
                command.Parameters.AddWithValue("@UtentePC", Environment.UserName)
                db_connection.Open()
                reader = command.ExecuteReader()
                dt.Load(reader)
                db_connection.Close()

            End Using

            If dt.Rows.Count > 0 Then
                ' Only the first matching row counts. A Cliente of 0 leaves esistente False and
                ' still fills the box with '0', while any positive code marks the machine as
                ' already activated.
                esistente = dt.Rows(0).Item("Cliente") > 0
                codice_cliente = dt.Rows(0).Item("Cliente").ToString
            End If

            ' Reached only when the query succeeds; on an exception the text boxes keep whatever
            ' they showed before.
            inizializza()

        Catch ex As Exception

            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

        End Try

    End Sub

    Private Sub SalvaCodici()

        Try

            '
            ' MODIFICA DEL record se esistente (clienti vecchi)
            '
            Dim numrecord_ins As Integer
            ' When esistente is True the UPDATE is skipped, so numrecord_ins stays at its default
            ' of 0.
            If esistente = False Then

                codice_cliente = ClienteTextBox.Text

                Using db_connection As New SqlConnection(VariabiliApplicazione.__connessione_licenze)
                    Dim command As SqlCommand

                    Dim strCmd As String = String.Empty

                    strCmd &= "UPDATE Gestionale "
                    strCmd &= "set Codice  = @nuovocodice1, "
                    strCmd &= "    Cliente = @nuovocodice2 "
                    strCmd &= "where [CodiceMacchina] = @CodiceMacchina "
                    strCmd &= "and   [NomePC]         = @NomePC "
                    strCmd &= "and   [UtentePC]       = @UtentePC "

                    command = New SqlCommand(strCmd, db_connection)

                    ' Codice and Cliente both receive the customer code; nothing from the PIN box
                    ' is saved.
                    command.Parameters.AddWithValue("@nuovocodice1", codice_cliente)
                    command.Parameters.AddWithValue("@nuovocodice2", codice_cliente)
                    command.Parameters.AddWithValue("@CodiceMacchina", VariabiliApplicazione.__MAC)
                    command.Parameters.AddWithValue("@NomePC", My.Computer.Name)
                    command.Parameters.AddWithValue("@UtentePC", Environment.UserName)

                    db_connection.Open()
                    numrecord_ins = command.ExecuteNonQuery()
                    db_connection.Close()

                End Using

            End If

            ' There are three outcomes. With no existing activation and no row updated, a new row
            ' is inserted. With no existing activation and at least one row updated, the code is
            ' reported as changed. An existing activation stops without writing. Every branch
            ' except a failed insert closes the form.
            If esistente = False AndAlso numrecord_ins = 0 Then

                If CreaPosizione() Then
                    MessageBox.Show(Environment.NewLine & "Attivazione codici effettuata correttamente." & Environment.NewLine, "Informazioni di licenza.  [" & VariabiliApplicazione.__release_checker & "]", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Me.Close()
                Else
                    MessageBox.Show(Environment.NewLine & "Attivazione codici fallita." & Environment.NewLine, "Informazioni di licenza.  [" & VariabiliApplicazione.__release_checker & "]", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    ' After a failed insert the form stays open and is refilled so the user can
                    ' retry.
                    inizializza()
                End If

            ElseIf esistente = False AndAlso numrecord_ins > 0 Then

                MessageBox.Show(Environment.NewLine & "Variazione codici effettuata correttamente." & Environment.NewLine, "Informazioni di licenza.  [" & VariabiliApplicazione.__release_checker & "]", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Me.Close()
            Else

                MessageBox.Show(Environment.NewLine & "Proceduta interrotta. Attivazione codice già effettuata." & Environment.NewLine, "Informazioni di licenza.  [" & VariabiliApplicazione.__release_checker & "]", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()

            End If

        Catch ex As Exception

            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a new Gestionale row for this machine and user with the typed code. It returns True
    ''' only when the insert raises no exception; errors are logged and yield False.
    ''' </summary>
    Private Function CreaPosizione() As Boolean
        Dim esito As Boolean = False
        Try

            ' Re-reads the text box rather than relying on codice_cliente, which SalvaCodici
            ' already set from the same box.
            codice_cliente = ClienteTextBox.Text

            Using db_connection As New SqlConnection(VariabiliApplicazione.__connessione_licenze)

                Dim sql As String = String.Empty

                sql &= "INSERT INTO Gestionale ("
                sql &= "[CodiceMacchina], "
                sql &= "[Codice], "
                sql &= "[Cliente], "
                sql &= "[Data], "
                sql &= "[Ora], "
                sql &= "[Scadenza1], "
                sql &= "[Scadenza2], "
                sql &= "[Prodotto], "
                sql &= "[UtentePC], "
                sql &= "[NomePC], "
                sql &= "[Versione], "
                sql &= "[SO] "
                sql &= " ) VALUES ("
                sql &= "@CodiceMacchina, "
                sql &= "@Codice, "
                sql &= "@Cliente, "
                sql &= "@Data, "
                sql &= "@Ora, "
                sql &= "@Scadenza1, "
                sql &= "@Scadenza2, "
                sql &= "@Prodotto, "
                sql &= "@UtentePC, "
                sql &= "@NomePC, "
                sql &= "@Versione, "
                sql &= "@SO "
                sql &= " ) "

                Dim command As SqlCommand

                command = New SqlCommand(sql, db_connection)

                With command.Parameters
                    .AddWithValue("@CodiceMacchina", VariabiliApplicazione.__MAC)
                    .AddWithValue("@Codice", codice_cliente)
                    .AddWithValue("@Cliente", codice_cliente)
                    ' Date and time are stored as short strings in the current culture's format,
                    ' not as date values.
                    .AddWithValue("@Data", Now.ToShortDateString)
                    .AddWithValue("@Ora", Now.ToShortTimeString)
                    ' The two deadlines are set 30 and 60 days after the moment of insertion, also
                    ' as culture-formatted strings.
                    .AddWithValue("@Scadenza1", Now.AddDays(30).ToShortDateString)
                    .AddWithValue("@Scadenza2", Now.AddDays(60).ToShortDateString)
                    .AddWithValue("@Prodotto", VariabiliApplicazione.__gestionale)
                    .AddWithValue("@UtentePC", Environment.UserName)
                    .AddWithValue("@NomePC", My.Computer.Name)
                    .AddWithValue("@Versione", VariabiliApplicazione.__release_checker.ToString)
                    .AddWithValue("@SO", My.Computer.Info.OSFullName & " " & My.Computer.Info.OSPlatform & " " & My.Computer.Info.OSVersion)
                End With

                db_connection.Open()
                command.ExecuteNonQuery()
                db_connection.Close()

            End Using

            esito = True

        Catch ex As Exception

            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)

        End Try

        Return esito
    End Function


    Private Sub UscitaToolStripButton_Click(sender As Object, e As EventArgs) Handles UscitaToolStripButton.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Reloads from the database, discarding anything typed since the last lookup.
    ''' </summary>
    Private Sub ResetToolStripButton_Click(sender As Object, e As EventArgs) Handles ResetToolStripButton.Click

        CercaCodici()
    End Sub

    ''' <summary>
    ''' Rejects any non-numeric customer code, including an empty box, since IsNumeric returns False
    ''' for an empty string. Setting Cancel keeps focus in the box until the entry is valid; for
    ''' example, '123' passes while '12a' does not.
    ''' </summary>
    Private Sub ClienteTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ClienteTextBox.Validating

        Dim str_cliente As String = ClienteTextBox.Text

        If Not IsNumeric(str_cliente) Then
            MessageBox.Show(Environment.NewLine & "Codice inserito non valido." & Environment.NewLine, "Informazioni di licenza.  [" & VariabiliApplicazione.__release_checker & "]", MessageBoxButtons.OK, MessageBoxIcon.Information)

            e.Cancel = True
        End If

    End Sub

End Class
