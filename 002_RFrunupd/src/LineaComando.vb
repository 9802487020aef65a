Imports System.Collections.ObjectModel

Module LineaComando
    ''' <summary>
    ''' Accumulates every argument followed by a space, across all calls.
    ''' </summary>
    Public __linea_comando As String = String.Empty

    '   opzioni passare in linea comando
    '    --------------------------------
    '    /debug = verbose application

    Function LeggiRigaComando(ByVal argomenti As ReadOnlyCollection(Of String)) As Boolean
        Try
            Dim myopt As String
            Dim valore As String
            Dim parametro As String
            Dim posizione_uguale As Integer
            For Each myopt In argomenti
                __linea_comando += myopt & " "
                ' Spaces are stripped, so /de bug is read as /debug.
                myopt = myopt.Replace(" ", String.Empty)
                posizione_uguale = myopt.IndexOf("=")
                valore = String.Empty
                parametro = String.Empty
                If posizione_uguale > 0 Then
                    parametro = Left(myopt, posizione_uguale)
                    ' Mid is 1-based. For /debug=1 the = is at index 6, so parametro is /debug and
                    ' valore is 1.
                    valore = Mid(myopt, posizione_uguale + 2)
                Else
                    parametro = myopt
                End If
                parametro = Trim(parametro.ToLower)
                Select Case parametro
                    Case "/debug"
                        __verbose = True
                    Case Else
                        ' Any other option beeps and rejects the whole command line at once.
                        Beep()
                        Return False
                End Select
            Next
        Catch ex As Exception
            LogConsole.log(ex.Message.ToString & Environment.NewLine & Environment.NewLine & ex.StackTrace.ToString)
        End Try
        Return True
    End Function
End Module
