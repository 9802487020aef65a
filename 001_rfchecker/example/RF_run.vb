' Sta per RF_run.exe del produttore: fa solo la parte del programma ospite, avviare il checker.
Module RF_run

    Sub Main()
        Dim checker As New rf_checker.RF_start()
        checker.avvia(My.Application.CommandLineArgs)
    End Sub

End Module
