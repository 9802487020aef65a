' Stand-in for 7-Zip's 7za.exe, which the maker ships and which is not here. It does only what the
' updater calls: "7za e ARCHIVE -y -oDIR" extracts every file of a zip archive into DIR without its
' folder path, overwriting. Exit code 0, or 2 with a message on stderr on failure.
Imports System.IO
Imports System.IO.Compression

Module Estrai

    Function Main(ByVal argomenti() As String) As Integer
        Try
            If argomenti.Length < 2 OrElse argomenti(0).ToLower() <> "e" Then
                Throw New ArgumentException("uso: 7za e ARCHIVIO -y -oCARTELLA")
            End If
            Dim cartella As String = Environment.CurrentDirectory
            For Each argomento As String In argomenti
                If argomento.StartsWith("-o") Then cartella = argomento.Substring(2)
            Next
            Directory.CreateDirectory(cartella)
            Using archivio As ZipArchive = ZipFile.OpenRead(argomenti(1))
                For Each voce As ZipArchiveEntry In archivio.Entries
                    If voce.Name <> String.Empty Then voce.ExtractToFile(Path.Combine(cartella, voce.Name), True)
                Next
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("7za: " & ex.Message)
            Return 2
        End Try
    End Function

End Module
