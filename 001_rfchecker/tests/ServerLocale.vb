Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

''' <summary>
''' Server di aggiornamento dei test: HTTPS su 127.0.0.1 che serve i file di una cartella
''' sotto /download/ e annota le richieste. Il certificato, fatto con openssl per ogni server,
''' è il solo che i client accettano finché il server è aperto.
''' </summary>
Public Class ServerLocale
    Implements IDisposable

    Public ReadOnly cartella As String
    Public ReadOnly indirizzo As String
    ''' <summary>
    ''' Holds the requested file names in arrival order. They are added on the server thread under
    ''' SyncLock.
    ''' </summary>
    Public ReadOnly richieste As New List(Of String)
    ''' <summary>
    ''' Port 0 lets the system choose a free port; the real port is read after Start.
    ''' </summary>
    Private ReadOnly ascolto As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly certificato As X509Certificate2

    Public Sub New(cartella As String)
        Me.cartella = cartella
        ' Each server puts its certificate files in its own temporary folder.
        Dim cartella_certificato As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rfcert_" & Guid.NewGuid.ToString("N"))).FullName
        Openssl(cartella_certificato, "req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=127.0.0.1 -keyout chiave.pem -out certificato.pem")
        ' Packs the certificate and key into PKCS#12 with an empty password, matching the
        ' String.Empty passed to X509Certificate2 below.
        Openssl(cartella_certificato, "pkcs12 -export -in certificato.pem -inkey chiave.pem -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -out server.pfx")
        certificato = New X509Certificate2(Path.Combine(cartella_certificato, "server.pfx"), String.Empty)
        ' The callback is process-wide: while this server lives, ServicePointManager clients
        ' accept a server certificate only when its hash equals this one's, whatever the chain
        ' errors.
        ServicePointManager.ServerCertificateValidationCallback = Function(mittente, ricevuto, catena, errori) ricevuto IsNot Nothing AndAlso ricevuto.GetCertHashString() = certificato.GetCertHashString()
        ascolto.Start()
        ' The address is host and port only, with no scheme or path.
        indirizzo = "127.0.0.1:" & CType(ascolto.LocalEndpoint, IPEndPoint).Port
        ' Runs as a background thread so it cannot keep the test process alive.
        Dim servizio As New Thread(AddressOf Servi) With {.IsBackground = True}
        servizio.Start()
    End Sub

    ''' <summary>
    ''' Scrive rel.txt: un nome di archivio per riga, cifrato con la chiave vuota.
    ''' </summary>
    Public Sub Elenco(ParamArray archivi() As String)
        Dim cifratura As New RF_Crypt
        ' Each name is encrypted with the empty key, which CreaRijndael replaces with its default,
        ' then hex-encoded, one per line. A call with no names writes an empty file.
        File.WriteAllLines(Path.Combine(cartella, "rel.txt"), archivi.Select(Function(a) cifratura.ToHex2(cifratura.RijndaelEncrypt(String.Empty, a))))
    End Sub

    Private Shared Sub Openssl(cartella As String, argomenti As String)
        Using p As Process = Process.Start(New ProcessStartInfo("openssl", argomenti) With {.WorkingDirectory = cartella, .UseShellExecute = False, .RedirectStandardError = True})
            ' Reading stderr to the end before WaitForExit keeps a full pipe from blocking
            ' openssl.
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    Private Sub Servi()
        ' Dispose stops the listener, so AcceptTcpClient throws and the loop ends here; any other
        ' exception also ends serving.
        Try
            Do
                ' Serves one request per connection and disposes it after the reply, as the
                ' "Connection: close" header says.
                Using cliente As TcpClient = ascolto.AcceptTcpClient(), canale As New SslStream(cliente.GetStream())
                    canale.AuthenticateAsServer(certificato)
                    Dim lettore As New StreamReader(canale)
                    ' From the request line "GET /download/rel.txt HTTP/1.1", the second token
                    ' minus "/download/" gives "rel.txt".
                    Dim nome As String = lettore.ReadLine().Split(" "c)(1).Replace("/download/", String.Empty)
                    ' Header lines are skipped up to the blank line; a request body is never read.
                    Do Until lettore.ReadLine() = String.Empty
                    Loop
                    SyncLock richieste
                        richieste.Add(nome)
                    End SyncLock
                    Dim file_locale As String = Path.Combine(cartella, nome)
                    ' A missing file still gets recorded above and is answered with 404 and an
                    ' empty body.
                    Dim trovato As Boolean = File.Exists(file_locale)
                    Dim dati() As Byte = If(trovato, File.ReadAllBytes(file_locale), New Byte() {})
                    Dim intestazione() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & If(trovato, "200 OK", "404 Not Found") & vbCrLf & "Content-Length: " & dati.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    canale.Write(intestazione, 0, intestazione.Length)
                    canale.Write(dati, 0, dati.Length)
                End Using
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ascolto.Stop()
        ' Clearing the callback keeps this certificate from affecting later servers and tests.
        ServicePointManager.ServerCertificateValidationCallback = Nothing
    End Sub

End Class
