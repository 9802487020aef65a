Imports Microsoft.Win32

Module SolnoRa

    ''' <summary>
    ''' Dopo un aggiornamento installa RF_runcheck.dll nella cartella bin del gestionale (Robot, poi eBridge).
    ''' </summary>
    Public Sub aggiorna_solnora()
        ' Any failure is logged and not thrown, so an update run always goes on.
        Try
            Dim chiave As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings"
            ' With Nothing as the default, GetValue returns Nothing both for a missing key and for
            ' a missing value, so the second registry name is tried.
            Dim percorso As Object = Registry.GetValue(chiave & "\Robot\General", "PathEXE", Nothing)
            If percorso Is Nothing Then percorso = Registry.GetValue(chiave & "\BridgeForWindows\General", "PathEXE", Nothing)
            If percorso Is Nothing Then
                LogConsole.log("gestionale non trovato.")
            Else
                ' Copies from the common folder to PathEXE\bin; Installa copies only when the
                ' source is newer (TestRunupd checks this).
                InstallaFiles.Installa(IO.Path.Combine(VariabiliApplicazione.__cartella_common, __dll_runcheck), IO.Path.Combine(percorso.ToString, "bin\" & __dll_runcheck))
            End If
        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try
    End Sub

End Module
