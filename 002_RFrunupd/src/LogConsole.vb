Module LogConsole
    Public __log As String = String.Empty

    Public Sub setLog()
        __log = IO.Path.Combine(VariabiliApplicazione.__cartella_common, "__rel.log")
    End Sub

    Sub log(Optional ByVal stringa As String = "")
        Try
            If stringa = String.Empty Then
                stringa = Environment.NewLine
            Else
                Dim aa = "{0} {1} {2,-12} {3,-30} --> "
                Dim bb(3) As Object
                bb(0) = Now.ToString("d")
                bb(1) = Now.ToString("HH:mm:ss")
                bb(2) = "rf_runupd"
                bb(3) = My.Computer.Name.ToString & "/" & Environment.UserName
                stringa = String.Format(aa, bb) & " " & stringa + Environment.NewLine
            End If
            IO.File.AppendAllText(__log, stringa)
        Catch ex As Exception

        End Try
    End Sub


End Module
