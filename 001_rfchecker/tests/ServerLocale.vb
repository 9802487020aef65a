Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Server di aggiornamento dei test: HttpListener su 127.0.0.1 che serve i file di una cartella
''' sotto /download/ e annota le richieste.
''' </summary>
Public Class ServerLocale
    Implements IDisposable

    Public ReadOnly cartella As String
    Public ReadOnly indirizzo As String
    Public ReadOnly richieste As New List(Of String)
    Private ReadOnly ascolto As New HttpListener

    Public Sub New(cartella As String)
        Me.cartella = cartella
        Dim porta As New TcpListener(IPAddress.Loopback, 0)
        porta.Start()
        indirizzo = "127.0.0.1:" & CType(porta.LocalEndpoint, IPEndPoint).Port
        porta.Stop()
        ascolto.Prefixes.Add("http://" & indirizzo & "/")
        ascolto.Start()
        Dim servizio As New Thread(AddressOf Servi) With {.IsBackground = True}
        servizio.Start()
    End Sub

    ''' <summary>
    ''' Scrive rel.txt: un nome di archivio per riga, cifrato con la chiave vuota.
    ''' </summary>
    Public Sub Elenco(ParamArray archivi() As String)
        Dim cifratura As New RF_Crypt
        File.WriteAllLines(Path.Combine(cartella, "rel.txt"), archivi.Select(Function(a) cifratura.ToHex2(cifratura.RijndaelEncrypt(String.Empty, a))))
    End Sub

    Private Sub Servi()
        Try
            Do
                Dim contesto As HttpListenerContext = ascolto.GetContext()
                Dim nome As String = contesto.Request.Url.AbsolutePath.Replace("/download/", String.Empty)
                SyncLock richieste
                    richieste.Add(nome)
                End SyncLock
                Dim file_locale As String = Path.Combine(cartella, nome)
                If File.Exists(file_locale) Then
                    Dim dati() As Byte = File.ReadAllBytes(file_locale)
                    contesto.Response.OutputStream.Write(dati, 0, dati.Length)
                Else
                    contesto.Response.StatusCode = 404
                End If
                contesto.Response.Close()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ascolto.Close()
    End Sub

End Class
