Imports System.Net

Public Class __Upgrade


    Enum release
        nome
        major
        minor
        build
        privat
    End Enum

    Private WithEvents W As New WebClient

    ''' <summary>
    ''' These defaults apply until the caller overrides them, and relative file names resolve
    ''' against the current directory.
    ''' </summary>
    Property KeyCrypt As String = String.Empty
    Property directory_aggiornamenti As String = String.Empty
    Property stringa_ricerca As String = String.Empty
    ''' <summary>
    ''' The default executable name is this assembly's name plus .exe.
    ''' </summary>
    Property nome_applicazione As String = My.Application.Info.AssemblyName & ".exe"
    Property file_versioni As String = "__rel.dat"
    Property file_upgrade As String = "__upgrade.exe"
    Property server_download As String = "updates.example"

    ''' <summary>
    ''' Downloads rel.txt from server_download over HTTPS to file_versioni, overwriting any existing
    ''' file. Returns True only if the download completes; otherwise it logs the error and returns
    ''' False.
    ''' </summary>
    Public Function ScaricaElencoVersioni(Optional ByVal silenzioso As Boolean = True) As Boolean
        ScaricaElencoVersioni = False
        Try
            Using down As New System.Net.WebClient
                Dim uri = New System.Uri("https://" & server_download & "/download/rel.txt")
                down.DownloadFile(uri, file_versioni)
            End Using
            ScaricaElencoVersioni = True
        Catch ex As Exception
            LogConsole.log("ERRORE" & Environment.NewLine & Environment.NewLine & ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString & Environment.NewLine & Environment.NewLine)
        End Try

    End Function


End Class
