''' <summary>
''' Drives the program's window on the shared forms' thread through Ejec, checking that it loads
''' CFG.xml, starts and stops the service from toolbar, menu and tray items, saves settings, and
''' hides to the tray on close. Each test picks its own free port and writes CFG.xml before opening
''' the form. Service state is checked through /stsobt, where Nothing means no answer.
''' </summary>
Public Class VentanaTests
    <Fact>
    Public Sub Inicio_LeeCFG_YConAutoIniciarArrancaElServicio()
        Dim Prto As String = PrtoLbr()

        ' Without CFG.xml the form shows the default port 8080, and Start is enabled because the
        ' box is not empty.
        IO.File.Delete(NomArchCFG)
        Dim Frm As frmSTL_SvcWeb = Frm_Abr()
        Assert.Equal("8080", Frm.txtPrto.Text)
        Assert.True(Frm.toolIniSvcW.Enabled)
        Ejec(AddressOf Frm.Dispose)

        CFG_Escr(Prto, True)
        ' Runs the built program under mono as its own process; auto-start in CFG.xml must start
        ' the service with no clicks.
        Using Prc As Process = Process.Start(New ProcessStartInfo("mono", IO.Path.Combine(DirPrg, "Dalrenix.exe")) With {.UseShellExecute = False})
            Dim Rsp As String = Nothing

            ' Polls up to 60 times, 500 ms apart, about 30 seconds in all; the process is killed
            ' before the assert so a failure leaves none running.
            For Intento As Integer = 1 To 60
                Threading.Thread.Sleep(500)
                Rsp = Sts(Prto)
                If Rsp IsNot Nothing Then Exit For
            Next
            Prc.Kill()
            Assert.Equal("True", Rsp)
        End Using
    End Sub

    <Fact>
    Public Sub Iniciar_YDetener_CambianSiElServicioContesta()
        Dim Prto As String = PrtoLbr()

        CFG_Escr(Prto, False)
        Dim Frm As frmSTL_SvcWeb = Frm_Abr()
        ' With auto-start off, nothing answers until a Start item is clicked.
        Assert.Null(Sts(Prto))

        Ejec(AddressOf Frm.toolIniSvcW.PerformClick)
        Assert.Equal("True", Sts(Prto))
        Assert.Equal("Servicio Web Iniciado", Frm.lblStMsg.Text)
        ' The checks mix toolbar, menu and tray items, so starting or stopping from one place must
        ' update the items in the others.
        Assert.False(Frm.mnuIniSvcW.Enabled)
        Assert.True(Frm.ctxDetSvcW.Enabled)

        Ejec(AddressOf Frm.toolDetSvcW.PerformClick)
        Assert.Null(Sts(Prto))
        Assert.Equal("Servicio Web Detenido", Frm.lblStMsg.Text)
        Assert.True(Frm.ctxIniSvcW.Enabled)

        Ejec(AddressOf Frm.mnuIniSvcW.PerformClick)
        Assert.Equal("True", Sts(Prto))
        Ejec(AddressOf Frm.ctxDetSvcW.PerformClick)
        Assert.Null(Sts(Prto))

        ' The port just typed, still in the box, is the one the service starts on.
        Dim PrtoNvo As String = PrtoLbr()
        ' The port is typed and Start clicked in one Ejec, so no validation or save runs between
        ' them.
        Ejec(Sub()
                 Frm.txtPrto.Text = PrtoNvo
                 Frm.toolIniSvcW.PerformClick()
             End Sub)
        Assert.Equal("True", Sts(PrtoNvo))
        Ejec(AddressOf Frm.toolDetSvcW.PerformClick)
        Ejec(AddressOf Frm.Dispose)
    End Sub

    <Fact>
    Public Sub Guardar_YElPuerto_EscribenCFG()
        CFG_Escr(PrtoLbr(), False)
        Dim Frm As frmSTL_SvcWeb = Frm_Abr()

        Ejec(Sub()
                 Frm.txtPrto.Text = "7777"
                 Frm.chkEsAutoIni.Checked = True
                 Frm.toolGrdCfg.PerformClick()
             End Sub)
        Assert.Equal("Configuración guardada", Frm.lblStMsg.Text)
        Dim CFG As Cfg = New Cfg().Dz(NomArchCFG)
        Assert.Equal("7777", CFG.PrtoSvcW)
        Assert.True(CFG.EsAutoIni)

        Ejec(Sub()
                 Frm.txtPrto.Text = "7778"
                 ' OnValidated is protected, so reflection raises it as leaving the box would;
                 ' that alone saves the new port to CFG.xml.
                 GetType(Control).GetMethod("OnValidated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Frm.txtPrto, {EventArgs.Empty})
             End Sub)
        Assert.Equal("7778", New Cfg().Dz(NomArchCFG).PrtoSvcW)

        ' An empty port box disables Start.
        Ejec(Sub() Frm.txtPrto.Text = "")
        Assert.False(Frm.toolIniSvcW.Enabled)
        Ejec(AddressOf Frm.Dispose)
    End Sub

    <Fact>
    Public Sub Cerrar_VaALaBandeja_RestaurarVuelve_YSalirDetiene()
        Dim Prto As String = PrtoLbr()

        CFG_Escr(Prto, False)
        Dim Frm As frmSTL_SvcWeb = Frm_Abr()

        Dim Crr As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' Raising OnFormClosing with UserClosing must cancel the close and take the window off the
        ' taskbar instead.
        Ejec(Sub() GetType(Form).GetMethod("OnFormClosing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Frm, {Crr}))
        Assert.True(Crr.Cancel)
        Assert.False(Frm.ShowInTaskbar)

        ' Restore brings the window back to the taskbar in the normal state.
        Ejec(AddressOf Frm.ctxRstr.PerformClick)
        Assert.True(Frm.ShowInTaskbar)
        Assert.Equal(FormWindowState.Normal, Frm.WindowState)

        Ejec(AddressOf Frm.ctxIniSvcW.PerformClick)
        Assert.Equal("True", Sts(Prto))
        ' Salir also stops the running service, so nothing answers afterwards.
        Ejec(AddressOf Frm.ctxSal.PerformClick)
        Assert.Null(Sts(Prto))
    End Sub
End Class
