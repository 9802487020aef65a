''' <summary>
''' Parses the program's command-line arguments into public module-level flags that the rest of the
''' program reads, and keeps a copy of the raw command line. LeggiRigaComando must run before those
''' flags are consulted; until then they hold their defaults, with __silenzioso starting True.
''' </summary>
Module LineaComando

    Public __w10 As Boolean = False
    Public __install As Boolean = False
    Public __silenzioso As Boolean = True
    Public __registrazione As Boolean = False
    Public __autolog As Boolean = False
    Public __sendlog As Boolean = False
    Public __verbose As Boolean = False
    Public __linea_comando As String = String.Empty

    Public Function LeggiRigaComando(ByVal argomenti As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean

        Try

            For Each arg As String In argomenti

                ' Each argument is appended with a trailing space before any cleanup, and this
                ' string is never reset, so a second call appends to the first.
                __linea_comando &= arg & " "

                '
                'rimuove gli spazi dai parametri (eventualmente comodi se sono tra doppi apici)
                '
                arg = arg.Replace(" ", String.Empty)

                Dim posizione As Integer = arg.IndexOf("=")
                Dim parametro As String = String.Empty
                Dim valore As String = String.Empty

                ' Only an '=' after the first character splits the argument: for '/log=x' IndexOf
                ' gives 4, Left takes '/log', and Mid, being 1-based, starts at 6, just past the
                ' '='.
                If posizione > 0 Then
                    parametro = Left(arg, posizione)
                    valore = Mid(arg, posizione + 2)
                Else
                    parametro = arg
                End If
                parametro = Trim(parametro.ToLower)

                ' Matching is case-insensitive because of the ToLower above, and unrecognized
                ' switches are ignored without error.
                Select Case parametro

                    Case "/install"

                        __install = True

                    Case "/debug"      'non visibile

                        __silenzioso = False

                    Case "/reg"      'apre la finestra inserimento utente e pin

                        __registrazione = True

                    Case "/log"      'abilita il log

                        __autolog = True

                    Case "/sendlog"     'spedisce il log alla fine

                        __sendlog = True

                    Case "/verbose"

                        __verbose = True

                    Case "/w"     'w10

                        __w10 = True

                End Select

            Next

            Return True

        Catch ex As Exception

            MessageBox.Show("Errore nella linea di comando." & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine, My.Application.Info.AssemblyName & " - errore.", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False

        End Try

    End Function

End Module
