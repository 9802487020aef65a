Imports System.Collections.ObjectModel

Module VariabiliApplicazione

    Public __argomenti As ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
    Public __verbose As Boolean = False
    'cartella comune con rf_checker: stesso log e stessi file
    Public __cartella_common As String = Environment.GetEnvironmentVariable("CommonProgramFiles") & "\RF\rf_checker"
    Public __cartella_common_temp As String = __cartella_common & "\__rfrun.data"
    'nomi dei file, combinati con le cartelle dal codice
    Public __runupd_exe As String = "RF_runupd.exe"
    Public __rfrun_exe As String = "RF_run.exe"
    Public __dll_checker As String = "RF_checker.dll"
    Public __dll_runcheck As String = "RF_runcheck.dll"
    Public __aggiornamento As New __Upgrade
    Public __crypt As New RF_Crypt

End Module
