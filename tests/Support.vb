Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program's folder, a FrmSpool started as the program starts it, its
''' tick, and the stand-ins that a tick needs.
''' </summary>
Module Support
    ''' <summary>
    ''' The folder of the program and of the test runner beside it: its settings files lie here.
    ''' </summary>
    Public ReadOnly Folder As String = Application.StartupPath
    Public ReadOnly Root As String = Path.GetFullPath(Folder & "/../../../..")

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' A FrmSpool loaded with pathdb.inav naming a new folder, which then holds its databases.
    ''' </summary>
    Public Function Started() As FrmSpool
        File.WriteAllText(Folder & "/pathdb.inav", NewFolder() & vbLf)
        Dim spool As New FrmSpool
        Try
            spool.Show()
        Finally
            File.Delete(Folder & "/pathdb.inav")
        End Try
        Return spool
    End Function

    Public Sub Tick(ByVal spool As FrmSpool)
        GetType(FrmSpool).GetMethod("Tim_Spool_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(spool, {spool.Tim_Spool, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Starts the VelriTec stand-in of stubs/standins.sh, which the tick needs to find running.
    ''' It runs apart from this process, as Mono keeps the name that its own children start with.
    ''' </summary>
    Public Sub StartVelriTec()
        Process.Start("bash", "-c ""bash '" & Root & "/stubs/standins.sh' velritec &""").WaitForExit()
        Do Until Process.GetProcessesByName("VelriTec").Length > 0
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Sub StopVelriTec()
        For Each standIn As Process In Process.GetProcessesByName("VelriTec")
            standIn.Kill()
        Next
        Do While Process.GetProcessesByName("VelriTec").Length > 0
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' Starts the program's executable, or this test program, with its icon docked in a tray
    ''' (Debian's trayer), and waits for it to end by itself; or, while VelriTec runs, first sees
    ''' it run on for some ticks and then stops VelriTec.
    ''' </summary>
    Public Function EndsByItself(ByVal exe As String, Optional ByVal untilVelriTecStops As Boolean = False) As Boolean
        Using tray As Process = Process.Start("trayer"), program As Process = Process.Start("mono", Folder & "/" & exe)
            Try
                If untilVelriTecStops Then
                    If program.WaitForExit(5000) Then Return False
                    StopVelriTec()
                End If
                If program.WaitForExit(30000) Then Return program.ExitCode = 0
                program.Kill()
                Return False
            Finally
                tray.Kill()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Runs act, closing each message box that it shows, and returns how many it showed.
    ''' </summary>
    Public Function Messages(ByVal act As Action) As Integer
        Dim shown As Integer = 0
        Using answer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(form) form.GetType().Name = "MessageBoxForm").ToList()
                                            shown += 1
                                            box.Close()
                                        Next
                                    End Sub
            act()
        End Using
        Return shown
    End Function

    Public Function Row(ByVal printer As String, ByVal client As Integer, ByVal copies As String, ByVal page As String, ByVal pag As Integer) As db_stampe
        Return New db_stampe With {.Nome_Stampante = printer, .Id_Cliente = client, .Stampa_Copie = copies, .Stampa_byte = page,
                                   .Stampa_pag = pag, .Stampa_Stato = "A", .Stampa_Data = "20261218093015", .Nometxt = "mario"}
    End Function
End Module

''' <summary>
''' Started by the menu test as a child process: the tray menu's "Chiudi" must end it before Main
''' returns 3.
''' </summary>
Module ChildProgram
    Function Main() As Integer
        Dim spool As New FrmSpool
        spool.C_Menu_Chiudi.PerformClick()
        Return 3
    End Function
End Module
