<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: the program's folder, its CFG.xml, a free port and a request to the web service.
Public Module Prueba
    Public ReadOnly DirPrg As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly NomArchCFG As String = IO.Path.Combine(DirPrg, "CFG.xml")

    Public Function PrtoLbr() As String
        Dim Lst As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)

        Lst.Start()
        PrtoLbr = CType(Lst.LocalEndpoint, Net.IPEndPoint).Port.ToString
        Lst.Stop()
    End Function

    Public Sub CFG_Escr(ByVal Prto As String, ByVal EsAutoIni As Boolean)
        Dim CFG As New Cfg

        CFG.PrtoSvcW = Prto
        CFG.EsAutoIni = EsAutoIni
        CFG.Sz(NomArchCFG)
    End Sub

    ' The forms of all tests live on one thread with its message loop, as the program's one form does.
    Private ReadOnly _HiloUI As Threading.SynchronizationContext = HiloUI_Ini()

    Private Function HiloUI_Ini() As Threading.SynchronizationContext
        Dim Ctx As Threading.SynchronizationContext = Nothing
        Dim Lst As New Threading.ManualResetEvent(False)
        Dim Hilo As New Threading.Thread(Sub()
                                             Ctx = New WindowsFormsSynchronizationContext
                                             Threading.SynchronizationContext.SetSynchronizationContext(Ctx)
                                             Lst.Set()
                                             Do ' Salir ends the loop with Application.Exit
                                                 Application.Run()
                                             Loop
                                         End Sub) With {.IsBackground = True}

        Hilo.SetApartmentState(Threading.ApartmentState.STA)
        Hilo.Start()
        Lst.WaitOne()
        Return Ctx
    End Function

    ' Runs an action on the forms' thread, as a click does.
    Public Sub Ejec(ByVal Acc As MethodInvoker)
        _HiloUI.Send(Sub(Est) Acc(), Nothing)
    End Sub

    Public Function Frm_Abr() As frmSTL_SvcWeb
        Dim Frm As frmSTL_SvcWeb = Nothing

        ' The user that the program's start gives its thread (root here); Send carries it to the forms' thread.
        Threading.Thread.CurrentPrincipal = New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent)
        Ejec(Sub()
                 Frm = New frmSTL_SvcWeb
                 Frm.Show()
             End Sub)
        Return Frm
    End Function

    Public Function Cli() As Net.WebClient
        Return New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
    End Function

    ' The answer of /stsobt, or Nothing when the service does not answer.
    Public Function Sts(ByVal Prto As String) As String
        Try
            Return Cli.DownloadString("http://127.0.0.1:" & Prto & "/stsobt")
        Catch ex As Net.WebException
            Return Nothing
        End Try
    End Function
End Module
