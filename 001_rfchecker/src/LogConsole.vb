''' <summary>
''' Appends timestamped lines to a log file whose path setLog builds in the common folder, so setLog
''' must run before log. Write failures are swallowed, so logging never interrupts the caller.
''' </summary>
Module LogConsole
    Public __log As String = String.Empty

    Public Sub setLog()
        LogConsole.__log = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "__rel.log")
    End Sub

    Public Sub log(Optional stringa As String = "")
        Try

            ' A call with no text writes a bare line break with no prefix.
            If stringa = String.Empty Then
                stringa = Environment.NewLine
            Else
                Dim info_user As String = String.Format("{0} {1} {2,-12} {3,-30} --> ", {Now.ToString("d"), Now.ToString("HH:mm:ss"), "rf_checker", My.Computer.Name & "/" & Environment.UserName})
                stringa = info_user & " " & stringa & Environment.NewLine
            End If

            IO.File.AppendAllText(LogConsole.__log, stringa)

        Catch ex As Exception
        End Try

    End Sub

End Module
