Imports System.Collections.ObjectModel

Module LineaComando
    Public __linea_comando As String = String.Empty

    '   opzioni passare in linea comando
    '    --------------------------------
    '    /debug = verbose application

    Function LeggiRigaComando(ByVal argomenti As ReadOnlyCollection(Of String)) As Boolean
        Try
            Dim myopt As String
            Dim valore_opz As String
            Dim valore_str As String
            Dim posizione_uguale As Integer
            For Each myopt In argomenti
                __linea_comando += myopt.ToString & " "
                myopt = myopt.Replace(" ", String.Empty)
                posizione_uguale = myopt.IndexOf("=")
                valore_opz = String.Empty
                valore_str = String.Empty
                If posizione_uguale > 0 Then
                    valore_str = Left(myopt, posizione_uguale)
                    valore_opz = Mid(myopt, posizione_uguale + 2)
                Else
                    valore_str = myopt
                End If
                valore_str = Trim(valore_str.ToLower)
                Select Case valore_str
                    Case "/debug"
                        __verbose = True
                    Case Else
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
