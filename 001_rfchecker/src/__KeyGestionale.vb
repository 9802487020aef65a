Imports System.IO

''' <summary>
''' Holds one set of enable flags, codes, expiry dates and messages. It is filled either from SQL
''' Server (leggi_database, then inizializza) or from the local key file (leggi, then decodifica).
''' It is saved to that file by scrivi through codifica.
''' </summary>
Public Class __KeyGestionale

#Region " Definizione delle proprieta "

    ''' <summary>
    ''' Encrypted hex text exactly as written to or read from the key file: codifica sets it and
    ''' decodifica reads it.
    ''' </summary>
    Public Property key As String = String.Empty
    Public Property connessione As String = String.Empty
    ''' <summary>
    ''' Filled by leggi_database; inizializza looks only at its first row.
    ''' </summary>
    Public Property dt As New DataTable
    Public Property nome_file_key As String = String.Empty

    Public Property Codice As String = String.Empty
    ' da leggere dalla tabella LICENZE
    Public Property LicenzaAbilitata As Boolean = True
    Public Property CodiceMacchina As String = String.Empty
    Public Property Abilitato As Boolean = True
    Public Property Visto1 As Boolean = False

    Public Property Error1 As Boolean = False
    Public Property Error2 As Boolean = False
    Public Property Error3 As Boolean = False

    ' da leggere dalla tabella GESTIONALE
    Public Property scadenza1 As Date
    Public Property scadenza2 As Date

    Public Property ScadLic1 As Date
    Public Property ScadLic2 As Date

    Public Property Messaggio1 As String = String.Empty
    Public Property Messaggio2 As String = String.Empty

    Public Property MsgLic1 As String = String.Empty
    Public Property MsgLic2 As String = String.Empty

    ''' <summary>
    ''' Field separator used both to join in codifica and to split in decodifica. If it appears
    ''' inside Codice, CodiceMacchina or a message, the split yields extra items and every later
    ''' field shifts.
    ''' </summary>
    Public Property cTab As String = __cTab

#End Region

#Region " Definizione dei metodi "

    ''' <summary>
    ''' Only stores the key-file path and the connection string; no file or database access happens
    ''' until a reading or writing method is called.
    ''' </summary>
    Sub New(ByVal nome_file As String, ByVal connessione_database As String)
        Me.nome_file_key = nome_file
        connessione = connessione_database
    End Sub

    ''' <summary>
    ''' Copies row 0 of dt into the properties by column name; when dt has no rows, every property
    ''' keeps its current value.
    ''' </summary>
    Public Sub inizializza()
        Try
            If dt.Rows.Count > 0 Then
                ' A column is taken only if its runtime type is Boolean. DBNull, for example
                ' Licenze columns with no matching licence row, falls back to a default: False
                ' here, True for Abilitato and LicenzaAbilitata.
                Visto1 = IIf(dt.Rows(0).Item("Visto1").GetType Is GetType(Boolean), dt.Rows(0).Item("Visto1"), False)
                Abilitato = IIf(dt.Rows(0).Item("Abilitato").GetType Is GetType(Boolean), dt.Rows(0).Item("Abilitato"), True)
                Codice = dt.Rows(0).Item("Codice").ToString
                LicenzaAbilitata = IIf(dt.Rows(0).Item("LicenzaAbilitata").GetType Is GetType(Boolean), dt.Rows(0).Item("LicenzaAbilitata"), True)
                CodiceMacchina = dt.Rows(0).Item("CodiceMacchina").ToString
                ' A value that is not a date gives Nothing, which as a Date is the default value
                ' 1/1/0001 00:00:00.
                scadenza1 = IIf(IsDate(dt.Rows(0).Item("scadenza1")), dt.Rows(0).Item("scadenza1"), Nothing)
                scadenza2 = IIf(IsDate(dt.Rows(0).Item("scadenza2")), dt.Rows(0).Item("scadenza2"), Nothing)
                ScadLic1 = IIf(IsDate(dt.Rows(0).Item("ScadLic1")), dt.Rows(0).Item("ScadLic1"), Nothing)
                ScadLic2 = IIf(IsDate(dt.Rows(0).Item("ScadLic2")), dt.Rows(0).Item("ScadLic2"), Nothing)
                Messaggio1 = dt.Rows(0).Item("Messaggio1").ToString
                Messaggio2 = dt.Rows(0).Item("Messaggio2").ToString
                MsgLic1 = dt.Rows(0).Item("MsgLic1").ToString
                MsgLic2 = dt.Rows(0).Item("MsgLic2").ToString
                Error1 = IIf(dt.Rows(0).Item("Error1").GetType Is GetType(Boolean), dt.Rows(0).Item("Error1"), False)
                Error2 = IIf(dt.Rows(0).Item("Error2").GetType Is GetType(Boolean), dt.Rows(0).Item("Error2"), False)
                Error3 = IIf(dt.Rows(0).Item("Error3").GetType Is GetType(Boolean), dt.Rows(0).Item("Error3"), False)
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString + Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString + Environment.NewLine + Environment.NewLine)
            If Not LineaComando.__silenzioso Then __RF_errore.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Joins 16 fields in a fixed order, encrypts the string and hex-encodes it into key. The order
    ''' must match the indexes in decodifica: Abilitato is 0, the four dates are 4 to 7, Visto1 is
    ''' 12 and Error1 to Error3 are 13 to 15.
    ''' </summary>
    Private Function codifica() As Boolean
        Dim ret As Boolean = False, result As String = String.Empty
        Dim RF_Crypt As New RF_Crypt
        Try

            Dim ris As String = String.Empty
            ris += Abilitato.ToString & cTab
            ris += Codice & cTab
            ris += LicenzaAbilitata.ToString & cTab
            ris += CodiceMacchina & cTab

            ' Date.ToString and the CDate in decodifica both use the current culture, so dates
            ' round-trip only when the culture is the same for writing and reading.
            ris += scadenza1.ToString & cTab
            ris += scadenza2.ToString & cTab

            ris += ScadLic1.ToString & cTab
            ris += ScadLic2.ToString & cTab

            ris += Messaggio1 & cTab
            ris += Messaggio2 & cTab

            ris += MsgLic1 & cTab
            ris += MsgLic2 & cTab

            ris += Visto1.ToString & cTab

            ris += Error1.ToString & cTab
            ris += Error2.ToString & cTab
            ' The last field has no trailing separator, so Split gives back exactly 16 items.
            ris += Error3.ToString

            result = RF_Crypt.ToHex2(RF_Crypt.RijndaelEncrypt(Nothing, ris))
            key = result
            ret = True
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString + Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString + Environment.NewLine + Environment.NewLine)
            If Not LineaComando.__silenzioso Then __RF_errore.Show(ex)
        End Try
        Return ret
    End Function

    Private Function decodifica() As Boolean
        Dim ret As Boolean = False
        Dim RF_Crypt As New RF_Crypt
        Try
            Dim ris As String = RF_Crypt.RijndaelDecrypt(Nothing, RF_Crypt.ToByte2(key))
            Dim t() As String = Split(ris, cTab)
            ' Fewer than 12 items means the text is not a usable key: the file is deleted and
            ' False is returned, with the properties unchanged.
            If t.Length >= 12 Then

                Abilitato = CBool(t(0))
                Codice = t(1)
                LicenzaAbilitata = CBool(t(2))
                CodiceMacchina = t(3)

                scadenza1 = CDate(t(4))
                scadenza2 = CDate(t(5))

                ScadLic1 = CDate(t(6))
                ScadLic2 = CDate(t(7))

                Messaggio1 = t(8)
                Messaggio2 = t(9)

                MsgLic1 = t(10)
                MsgLic2 = t(11)

                ' Visto1 and the Error flags are read only when enough items are present, so
                ' shorter keys still load the first 12 fields.
                If t.Length >= 13 Then
                    Visto1 = CBool(t(12))
                End If

                If t.Length >= 14 Then
                    Error1 = CBool(t(13))
                    Error2 = CBool(t(14))
                    Error3 = CBool(t(15))
                End If

                ret = True
            Else
                File.Delete(nome_file_key)
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString + Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString + Environment.NewLine + Environment.NewLine)
            If Not LineaComando.__silenzioso Then __RF_errore.Show(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Metodo di scrittura della key di registrazione
    ''' </summary>
    Public Function scrivi() As Boolean
        Dim ret As Boolean = False
        Try
            ' The result of codifica is ignored; if it fails, key keeps its previous value and
            ' that value is written.
            codifica()
            ' Creating and closing first guarantees the file exists; WriteAllText then replaces
            ' its whole content.
            File.Create(nome_file_key).Close()
            File.WriteAllText(nome_file_key, key)
            ret = True
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString + Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString + Environment.NewLine + Environment.NewLine)
            If Not LineaComando.__silenzioso Then __RF_errore.Show(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Metodo di lettura della key dal file
    ''' </summary>
    Public Function leggi() As Boolean
        Dim ret As Boolean = False
        Try
            ' A missing file returns False. An existing file returns True once read, whatever
            ' decodifica then reports.
            If File.Exists(nome_file_key) Then
                key = File.ReadAllText(nome_file_key)
                ret = True
                decodifica()
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" + Environment.NewLine + Environment.NewLine + ex.Message.ToString + Environment.NewLine + Environment.NewLine + ex.StackTrace.ToString + Environment.NewLine + Environment.NewLine)
            If Not LineaComando.__silenzioso Then __RF_errore.Show(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Reads the row registered for this MAC address, computer name and Windows user. The Licenze
    ''' columns are aliased so their names match those inizializza expects.
    ''' </summary>
    Public Function leggi_database() As Boolean
        Dim ret As Boolean = False
        Try
            Using conn As New SqlClient.SqlConnection(connessione)
                Dim sql As String = String.Empty
                sql += "SELECT "
                sql += "Gestionale.Abilitato, "
                sql += "Gestionale.Codice, "
                sql += "Licenze.LicenzaAbilitata, "
                sql += "Gestionale.CodiceMacchina, "
                sql += "Gestionale.Scadenza1, "
                sql += "Gestionale.Scadenza2, "
                sql += "Licenze.Scadenza1 as ScadLic1, "
                sql += "Licenze.Scadenza2 as ScadLic2, "
                sql += "Gestionale.Messaggio1, "
                sql += "Gestionale.Messaggio2, "
                sql += "Licenze.Messaggio1 as MsgLic1, "
                sql += "Licenze.Messaggio2 as MsgLic2, "
                sql += "Gestionale.Visto1, "
                sql += "Gestionale.Error1, "
                sql += "Gestionale.Error2, "
                sql += "Gestionale.Error3 "
                sql += "from Gestionale "
                ' The left outer join keeps the Gestionale row even with no licence row; those
                ' columns then arrive as DBNull.
                sql += "left outer join Licenze on Licenze.Codice = Gestionale.Codice "
                sql += "where [CodiceMacchina] = @CodiceMacchina "
                sql += "and   [NomePC]         = @NomePC "
                sql += "and   [UtentePC]       = @UtentePC "

                Dim cmd As New SqlClient.SqlCommand(sql, conn)
                ' Joining with String.Empty turns a Nothing into an empty string, so every
                ' parameter gets a string value.
                cmd.Parameters.AddWithValue("@CodiceMacchina", __MAC & String.Empty)
                cmd.Parameters.AddWithValue("@NomePC", My.Computer.Name & String.Empty)
                cmd.Parameters.AddWithValue("@UtentePC", Environment.UserName & String.Empty)
                conn.Open()
                Dim rs As SqlClient.SqlDataReader = cmd.ExecuteReader
                ' Load takes every matching row, but only the first one is used later.
                dt.Load(rs)
                conn.Close()
            End Using
            ret = True
        Catch ex As Exception
        End Try
        ' Any database failure falls back to the key file. ret is set True on both paths, so this
        ' method always returns True. A successful query with zero rows leaves the properties
        ' unchanged and does not read the file.
        If Not ret Then
            leggi()
            ret = True
        Else
            inizializza()

        End If
        Return ret
    End Function

#End Region

End Class
