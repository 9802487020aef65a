''' <summary>
''' Checks the tasks that crea_pianificazione registers through the SCHTASKS found by way of
''' Prepara's PATH, as lines in the task file. Each line holds tab-separated fields: name, schedule,
''' start time, command and, last, the account. Riga finds a task's line by its name.
''' </summary>
Public Class TestPianificazioni

    Private Function Riga(nome As String) As String
        ' The tab after the name keeps SeaCheck1 from matching longer names.
        Return Tasks().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault(Function(r) r.StartsWith(nome & vbTab))
    End Function

    <Fact>
    Public Sub Si_creano_le_SeaCheck_con_orari_e_programmi()
        Prepara()
        __gest = New __KeyGestionale("RF_check.dll", String.Empty)
        crea_pianificazione()
        Dim run As String = Path.Combine(__cartella_common, "RF_run.exe")
        Dim upd As String = Path.Combine(__cartella_common, "RF_runupd.exe")
        ' The last field, the account, is cut off before comparing.
        Assert.Equal("SeaCheck0	DAILY	10:00:00	""" & upd & """", Riga("SeaCheck0").Substring(0, Riga("SeaCheck0").LastIndexOf(vbTab)))
        Assert.Contains("16:00:00	""" & upd & """	", Riga("SeaCheck1"))
        Assert.Contains("10:30:00	""" & run & """ /log	", Riga("SeaCheck2"))
        Assert.Contains("14:00:00	""" & run & """	", Riga("SeaCheck3"))
        Assert.Contains("16:30:00	""" & run & """	", Riga("SeaCheck4"))
        Assert.Contains("06:15:00	""" & run & """ /log	", Riga("SeaCheck5"))
        ' The per-user task exists only when __w10 is set.
        Assert.Null(Riga("Robot_" & Environment.UserName))
    End Sub

    <Fact>
    Public Sub Si_cancella_RobotEvolution_e_si_sostituisce_una_SeaCheck2_vecchia()
        Prepara()
        __gest = New __KeyGestionale("RF_check.dll", String.Empty)
        ' An existing task with this name must be deleted, and an existing SeaCheck2 with an old
        ' command must be replaced by the "/log" command.
        Schtasks("/create /TN RobotEvolution /SC DAILY /ST 09:00 /TR vecchio.exe")
        Schtasks("/create /TN SeaCheck2 /SC DAILY /ST 10:30:00 /TR vecchio.exe")
        crea_pianificazione()
        Assert.Null(Riga("RobotEvolution"))
        Assert.Contains("RF_run.exe"" /log", Riga("SeaCheck2"))
    End Sub

    <Fact>
    Public Sub Con_w_si_crea_il_task_utente_e_sotto_Windows_6_i_task_girano_come_SYSTEM()
        Prepara()
        __gest = New __KeyGestionale("RF_check.dll", String.Empty)
        __w10 = True
        crea_pianificazione()
        Assert.Contains("robotdisclp.exe", Riga("Robot_" & Environment.UserName))

        Prepara()
        ' Prepara sets "6.1"; with "5.1" every SeaCheck task runs as SYSTEM.
        __os_version = "5.1"
        crea_pianificazione()
        Assert.EndsWith(vbTab & "SYSTEM", Riga("SeaCheck0"))
        Assert.EndsWith(vbTab & "SYSTEM", Riga("SeaCheck5"))
    End Sub

End Class
