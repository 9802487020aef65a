''' <summary>
''' Appends timestamped lines to __rel.log in the common folder. setLog must be called first to set
''' the path, and write failures are swallowed so logging never throws.
''' </summary>
Module LogConsole
    Public __log As String = String.Empty

    Public Sub setLog()
        __log = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "__rel.log")
    End Sub

    Sub log(Optional ByVal stringa As String = "")
        Try
            ' An empty message writes just a blank line, without the header.
            If stringa = String.Empty Then
                stringa = Environment.NewLine
            Else
                Dim formato = "{0} {1} {2,-12} {3,-30} --> "
                Dim valori(3) As Object
                valori(0) = Now.ToString("d")
                valori(1) = Now.ToString("HH:mm:ss")
                valori(2) = "rf_runupd"
                valori(3) = My.Computer.Name & "/" & Environment.UserName
                stringa = String.Format(formato, valori) & " " & stringa + Environment.NewLine
            End If
            IO.File.AppendAllText(__log, stringa)
        Catch ex As Exception

        End Try
    End Sub


End Module
