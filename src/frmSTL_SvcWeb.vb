Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Principal
Imports System.Text

Public Class frmSTL_SvcWeb
    ''' <summary>
    ''' In-memory configuration shared by the form controls and the web commands; CFG_Crg replaces
    ''' it with the contents of _NomArchCFG, and CFG_Grd, Cmd_CfgGrd and txtPrto_Validated write it
    ''' back to that file.
    ''' </summary>
    Private _CFG As New Cfg
    Private context As System.Net.HttpListenerContext

    Private _EsAutoIni As Boolean
    ''' <summary>
    ''' Listener whose RequestReceived event drives _ws_RequestReceived. It is Nothing whenever the
    ''' service is stopped, which is how Scr_Mdo and WebSvc_Ini tell "never started or stopped"
    ''' apart from a live instance.
    ''' </summary>
    Private WithEvents _ws As DalrenixWS
    ''' <summary>
    ''' Local addresses filled by WebSvc_Ini; LstIP_Arm reads them for the tray tooltip and returns
    ''' an empty string until the service has been started once.
    ''' </summary>
    Private _LstIPs As List(Of Net.IPAddress)
    Private _LstPfj As New List(Of String)
    ''' <summary>
    ''' Configuration file kept next to the executable, so saving it may need write rights to the
    ''' application folder.
    ''' </summary>
    Private _NomArchCFG As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "CFG.xml")
    ''' <summary>
    ''' Overwritten by WebSvc_Ini with a wildcard-host prefix built from the configured port before
    ''' the listener is created.
    ''' </summary>
    Private _Pfj As String = "http://localhost:9595/"
    Private WithEvents _Tray As New NotifyIcon

    Private _StSvc As Boolean = True
    ''' <summary>
    ''' Root folder for static files; EsArch_Chk only serves files whose full path lies inside this
    ''' folder.
    ''' </summary>
    Private _SvcWPth As String = My.Application.Info.DirectoryPath

    ''' <summary>
    ''' Keeps the in-memory setting in step with the checkbox and refreshes the buttons; nothing is
    ''' written to disk here, so the choice survives a restart only after CFG_Grd or a web save.
    ''' </summary>
    Private Sub chkEsAutoIni_CheckedChanged(sender As Object, e As EventArgs) Handles chkEsAutoIni.CheckedChanged
        If IsNothing(_CFG) Then Return
        If IsNothing(_CFG.EsAutoIni) Then Return

        _CFG.EsAutoIni = Me.chkEsAutoIni.Checked

        Scr_Mdo()
    End Sub

    Private Sub CFGGrd_Click(sender As Object, e As EventArgs) Handles mnuCFGGrd.Click, toolGrdCfg.Click
        CFG_Grd()
    End Sub

    Private Sub ctxRstr_Click(sender As Object, e As EventArgs) Handles ctxRstr.Click
        WinRst()
    End Sub

    Private Sub DetSvcW_Click(sender As Object, e As EventArgs) Handles toolDetSvcW.Click, mnuDetSvcW.Click, ctxDetSvcW.Click
        WebSvc_Det()
    End Sub

    ''' <summary>
    ''' A user close is turned into a minimize to the tray, so the window's X never ends the
    ''' process; only Sal exits, because Application.Exit raises FormClosing with a different
    ''' CloseReason that is not cancelled.
    ''' </summary>
    Private Sub Form_SvcWeb_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True

            WinMin()
        End If
    End Sub

    Private Sub Form_SvcWeb_Load(sender As Object, e As EventArgs) Handles Me.Load
        If RecreatingHandle Then Return ' Mono raises Load again when ShowInTaskbar recreates the window

        Try
            ' Loading the file first matters: EsAutoIni decides below whether the listener starts
            ' and the window hides to the tray, or the window is shown normally.
            CFG_Crg()

            If _CFG.EsAutoIni Then
                WebSvc_Ini()

                WinMin()
            Else
                WinRst()
            End If

            Scr_Mdo()
        Catch ex As Exception
            ' If start-up fails after the listener was already running, it is stopped so no
            ' half-initialised service keeps the port open.
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            If Not IsNothing(_ws) Then
                If _ws.IsRunning Then
                    WebSvc_Det()
                End If
            End If
        End Try
    End Sub

    Private Sub _Tray_DoubleClick(sender As Object, e As EventArgs) Handles _Tray.DoubleClick
        WinRst()
    End Sub

    Private Sub IniSvcW_Click(sender As Object, e As EventArgs) Handles toolIniSvcW.Click, mnuIniSvcW.Click, ctxIniSvcW.Click
        ' Forces txtPrto_Validated to run before starting. WebSvc_Ini reloads the configuration
        ' from disk, so a port typed but not yet validated would otherwise be overwritten by the
        ' old file value.
        Me.ValidateChildren()

        WebSvc_Ini()
    End Sub

    ''' <summary>
    ''' Persists the port as soon as the text box loses focus validly; this is the step
    ''' IniSvcW_Click relies on before WebSvc_Ini reloads the file.
    ''' </summary>
    Private Sub txtPrto_Validated(sender As Object, e As EventArgs) Handles txtPrto.Validated
        If IsNothing(_CFG) Then Return

        _CFG.PrtoSvcW = txtPrto.Text

        _CFG.Sz(_NomArchCFG)
    End Sub

    Private Sub Sal_Click(sender As Object, e As EventArgs) Handles mnuSal.Click, ctxSal.Click
        Sal()
    End Sub

    ''' <summary>
    ''' Updates only the in-memory port on each keystroke so Scr_Mdo can disable the start commands
    ''' while the box is empty; disk is written only on validation.
    ''' </summary>
    Private Sub txtPrto_TextChanged(sender As Object, e As EventArgs) Handles txtPrto.TextChanged
        If IsNothing(_CFG) Then Return

        _CFG.PrtoSvcW = txtPrto.Text

        Scr_Mdo()
    End Sub

    ''' <summary>
    ''' Handles every HTTP request. It parses parameters from the body or the query string, answers
    ''' "/" with the home page, serves files found under the application folder, and otherwise
    ''' treats each path segment as a command. Every branch must write and close the response, and
    ''' any exception becomes a plain-text reply carrying the message.
    ''' </summary>
    Private Sub _ws_RequestReceived(sender As Object, context As System.Net.HttpListenerContext) Handles _ws.RequestReceived
        Dim SalirLoop As Boolean = False
        Dim PmtDic As New Dictionary(Of String, String)
        Dim Pth As String
        Dim QryStr As String = ""
        Dim QrySt As String

        Try
            With context.Request
                QrySt = .RawUrl
                ' Pth is lower-cased only for command matching; EsArch_Chk below receives a fresh,
                ' case-preserved path so files on case-sensitive file systems are still found.
                Pth = Gen.Pth_Obt(QrySt).ToLower
            End With

            Dim CntTyp As String = Gen.ContentType_Obt(context.Request.ContentType)

            If context.Request.HttpMethod = "POST" Then
                ' The body is decoded with the encoding the client declared; for a multipart
                ' upload nothing is read, so QryStr stays empty and PmtDic stays empty, and any
                ' command that needs a parameter fails with a missing-key exception caught below.
                Using Rdr As New StreamReader(context.Request.InputStream, context.Request.ContentEncoding)
                    Select Case CntTyp
                        Case "text/xml"
                            ' XML bodies are kept raw in QryStr and not split into parameters, so
                            ' the commands below see an empty PmtDic for them.
                            QryStr = Rdr.ReadToEnd
                        Case "multipart/form-data"
                        Case Else ' -----| "application/x-www-form-urlencoded"
                            QryStr = Rdr.ReadToEnd
                            PmtDic = Gen.DicPmt_Obt(QryStr)
                    End Select
                End Using
            ElseIf context.Request.HttpMethod = "GET" Then
                QryStr = Gen.QryStr_Obt(QrySt)

                PmtDic = Gen.DicPmt_Obt(QryStr)
            End If

            ' The root path is handled before the file check because "/" would otherwise map onto
            ' the application folder itself.
            If Pth = "/" Then
                Cmd_Home(context)

                SalirLoop = True

                Return
            End If

            Dim NomArch As String = ""

            ' Static files take priority over commands, so a file named like a command inside the
            ' application folder would shadow that command.
            If EsArch_Chk(Gen.Pth_Obt(QrySt), NomArch) Then
                Arch_Pro(context, NomArch)
            Else
                ' The path is split on "/", so "/list" yields an empty segment and then "list".
                ' Segments with no matching Case are skipped, and only "stsobt" sets SalirLoop to
                ' end the loop early; each other command writes and closes the response itself.
                For Each Cmd As String In Pth.Split("/"c)
                    Select Case Cmd
                        Case "archobt" ' -----| Obtiene todo el archivo de facturación
                            Cmd_ArchObt(context, PmtDic)

                        Case "cfg" ' -----| Confituración
                            Cmd_Cfg(context)

                        Case "cfggrd" ' -----| Confituración
                            Cmd_CfgGrd(context, PmtDic)

                        Case "list" ' -----| Lista archivos y contenido de carpetas
                            Cmd_List(context, PmtDic)

                        Case "logsnl" ' -----| Insertar registro en log señal
                            Cmd_LogSnlStlAnx(context, PmtDic)

                        Case "stsobt"
                            ' Status probe: replies with the Boolean text "True" as long as the
                            ' listener is answering.
                            RspHTTP_Escr(context, True)

                            SalirLoop = True
                    End Select

                    If SalirLoop Then Exit For
                Next
            End If
        Catch ex As Exception
            ' Any failure, including a missing required parameter, still produces a 200 reply
            ' whose body is the exception message plus a line break.
            Dim MsErr As String = String.Format("{0}{1}", ex.Message, vbCrLf)

            RspHTTP_Escr(context, MsErr)
        End Try
    End Sub

    ''' <summary>
    ''' Streams a file already validated by EsArch_Chk. Images are decoded into a Bitmap and
    ''' re-encoded in the format matching their extension. Zip files are sent as an attachment
    ''' through CopyStream, and anything else is copied as raw bytes. Closing the output stream at
    ''' the end is what completes the response.
    ''' </summary>
    Private Sub Arch_Pro(ByRef Context As Net.HttpListenerContext, ByVal NomArch As String)
        Dim file As FileInfo = New FileInfo(NomArch)

        Context.Response.StatusCode = 200

        ' The extension comparison is case-sensitive, so ".PNG" is not re-encoded and falls to the
        ' raw copy in Case Else.
        Select Case file.Extension
            Case ".ico"
                Using BmpImg As New Bitmap(NomArch)
                    Using MS As New MemoryStream
                        BmpImg.Save(MS, System.Drawing.Imaging.ImageFormat.Icon)

                        MS.WriteTo(Context.Response.OutputStream)
                    End Using
                End Using
            Case ".jpg", ".jpeg"
                Using BmpImg As New Bitmap(NomArch)
                    Using MS As New MemoryStream
                        BmpImg.Save(MS, System.Drawing.Imaging.ImageFormat.Jpeg)

                        MS.WriteTo(Context.Response.OutputStream)
                    End Using
                End Using
            Case ".png"
                Using BmpImg As New Bitmap(NomArch)
                    Using MS As New MemoryStream
                        BmpImg.Save(MS, System.Drawing.Imaging.ImageFormat.Png)

                        MS.WriteTo(Context.Response.OutputStream)
                    End Using
                End Using
            Case ".gif"
                Using BmpImg As New Bitmap(NomArch)
                    Using MS As New MemoryStream
                        BmpImg.Save(MS, System.Drawing.Imaging.ImageFormat.Gif)

                        MS.WriteTo(Context.Response.OutputStream)
                    End Using
                End Using
            Case ".zip"
                Context.Response.ContentType = "application/octet-stream"

                Context.Response.AddHeader("Content-disposition", "attachment; filename=" & NomArch)

                Using oStream As FileStream = New FileStream(NomArch, FileMode.Open, FileAccess.Read)
                    CopyStream(oStream, Context.Response.OutputStream)
                End Using
            Case Else
                Using oStream As FileStream = New FileStream(NomArch, FileMode.Open, FileAccess.Read)
                    oStream.CopyTo(Context.Response.OutputStream)
                End Using
        End Select

        Context.Response.OutputStream.Close()
    End Sub

    ''' <summary>
    ''' Copies in 4096-byte chunks until Read returns 0, which marks the end of the input; a short
    ''' read is written as-is, using bytesRead rather than the buffer length.
    ''' </summary>
    Public Shared Sub CopyStream(ByVal inputStream As System.IO.Stream, ByRef outputStream As System.IO.Stream)
        Dim buffer As Byte() = New Byte(4095) {}
        Dim bytesRead As Integer = inputStream.Read(buffer, 0, buffer.Length)

        Do While bytesRead > 0
            outputStream.Write(buffer, 0, bytesRead)

            bytesRead = inputStream.Read(buffer, 0, buffer.Length)
        Loop
    End Sub

    ''' <summary>
    ''' Saves the form's values to the configuration file, but only when the process runs in the
    ''' Administrator role; otherwise the user is told and nothing is written.
    ''' </summary>
    Private Sub CFG_Grd()
        If Not My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
            MsgBox("Se requiere ejecutar el Servicio Web como Adminstrador para poder guardar los parámetros", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Guardar parámetros")

            Return
        End If

        Try
            If IsNothing(_NomArchCFG) Then Return
            ' A missing configuration object is recreated so the save can still proceed from the
            ' control values alone.
            If IsNothing(_CFG) Then _CFG = New Cfg

            _CFG.PrtoSvcW = txtPrto.Text
            _CFG.EsAutoIni = chkEsAutoIni.Checked

            _CFG.Sz(_NomArchCFG)

            StMsg_Set("Configuración guardada")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Guardar configuración")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces _CFG with the deserialized file contents and pushes them into the controls. Setting
    ''' txtPrto.Text and chkEsAutoIni.Checked raises their change handlers, which copy the same
    ''' values straight back into _CFG.
    ''' </summary>
    Private Sub CFG_Crg()
        _CFG = _CFG.Dz(_NomArchCFG)

        txtPrto.Text = _CFG.PrtoSvcW
        chkEsAutoIni.Checked = _CFG.EsAutoIni

        Scr_Mdo()
    End Sub

    ''' <summary>
    ''' Downloads any file named by the "Arch" parameter, which Dir_Pro builds as a full,
    ''' URL-encoded path. The path is not limited to the application folder, unlike EsArch_Chk.
    ''' </summary>
    Private Sub Cmd_ArchObt(ByRef Context As Net.HttpListenerContext, ByVal PmtDic As Dictionary(Of String, String))
        Dim NomArch As String = PmtDic("Arch")
        Dim fInfo As New FileInfo(NomArch)

        If Not File.Exists(NomArch) Then
            ' A missing file gets status 404 with a readable message body instead of an exception,
            ' so the browser shows why the download failed.
            Context.Response.StatusCode = 404

            Dim Msj As String = String.Format("Archivo '{0}' no encontrado.", NomArch)
            Dim dats() As Byte = Encoding.Default.GetBytes(Msj)

            Context.Response.OutputStream.Write(dats, 0, dats.Length)
            Context.Response.OutputStream.Close()
        Else
            Try
                Context.Response.ContentType = "application/octet-stream"

                ' Only the file name, not its full path, is offered to the browser as the
                ' suggested download name.
                Context.Response.AddHeader("Content-disposition", "attachment; filename=" & fInfo.Name)

                Context.Response.StatusCode = 200

                Using oStream As FileStream = New FileStream(NomArch, FileMode.Open, FileAccess.Read)
                    oStream.CopyTo(Context.Response.OutputStream)
                End Using

                Context.Response.OutputStream.Close()
            Catch ex As Exception
                ' Errors after the headers were chosen are reported through status 500 with the
                ' exception message as the reason phrase.
                Context.Response.StatusCode = 500
                Context.Response.StatusDescription = ex.Message

                Context.Response.OutputStream.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the browser configuration page; the form posts to the "CfgGrd" command, which
    ''' Cmd_CfgGrd handles once the path is lower-cased in the request handler.
    ''' </summary>
    Private Sub Cmd_Cfg(ByRef Context As Net.HttpListenerContext)
        Dim rsp As New StringBuilder
        Dim Cmd As String
        Dim Pfj As String = "http://" + Context.Request.LocalEndPoint.ToString + "/"

        rsp.AppendLine("<!DOCTYPE html")

        rsp.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml"">")

        rsp.AppendLine("<head>")
        rsp.AppendLine("<title>Ventora - Consulta de Precios</title>")
        rsp.AppendFormat("<link rel='stylesheet' type='text/css' href='{0}Base/Base.css'>", Pfj)
        rsp.AppendFormat("<link rel='icon' type='image/png' href='{0}Base/Dalrenix.png'>", Pfj)
        rsp.AppendLine("</head>")

        rsp.AppendLine("<body class='cont'>")

        Cmd = Pfj + "CfgGrd"
        rsp.AppendLine("<span>")
        rsp.AppendLine("<p class='Encabezado1'>")
        rsp.AppendLine("STL Configuración Servidor Web")
        rsp.AppendLine("</p>")
        rsp.AppendLine("</span>")
        rsp.AppendLine("<div style='width:100%'>")
        rsp.AppendLine("<div class='centrado'>")

        rsp.AppendFormat("    <form id='form1' method='POST' action='{0}'>", Cmd)
        rsp.AppendLine("<h2>General</h2>")
        rsp.AppendLine("    <table>")
        rsp.AppendLine("        <tr>")
        rsp.AppendLine("            <td>")
        rsp.AppendLine("                  <span id='lblPrto'>Puerto:</span>")
        rsp.AppendLine("            </td>")
        rsp.AppendLine("            <td>")
        rsp.AppendFormat("                  <input name='txtPrto' type='text' maxlength='20' id='txtPrto' value='{0}'>", _CFG.PrtoSvcW)
        rsp.AppendLine("            </td>")
        rsp.AppendLine("        </tr>")

        rsp.AppendLine(" <td colspan='2'>")
        ' The "checked" attribute is emitted only when auto-start is on, so the form reflects the
        ' current in-memory setting.
        rsp.AppendFormat("<input name='chkEsAutoIni' type='checkbox' id='chkEsAutoIni' {0}>Auto iniciar</input>", IIf(_CFG.EsAutoIni, "checked", ""))
        rsp.AppendLine(" </td>")

        rsp.AppendLine("        <tr>")
        rsp.AppendLine("        </tr>")
        rsp.AppendLine("    </table>")
        rsp.AppendLine("<input name='CmdGrd' type='submit' value='Guardar'>")

        rsp.AppendLine("  </form>")

        rsp.AppendLine("</div>")
        rsp.AppendLine("</div>")

        rsp.AppendLine("</body>")

        rsp.AppendLine("</html>")

        RspHTTP_Escr(Context, rsp.ToString)
    End Sub

    ''' <summary>
    ''' Saves settings posted from the Cmd_Cfg form. Only the file and _CFG change, and the running
    ''' listener keeps its current port until it is stopped and started again.
    ''' </summary>
    Private Sub Cmd_CfgGrd(ByRef Context As Net.HttpListenerContext, ByVal PmtDic As Dictionary(Of String, String))
        Try
            ' A post without "txtPrto" throws a missing-key exception, which is caught below and
            ' returned as the reply text.
            _CFG.PrtoSvcW = PmtDic("txtPrto")
            ' Browsers send a checkbox field only when it is ticked, so the mere presence of the
            ' key means auto-start is on.
            _CFG.EsAutoIni = IIf(PmtDic.ContainsKey("chkEsAutoIni"), True, False)

            _CFG.Sz(_NomArchCFG)

            RspHTTP_Escr(Context, "Configuración guardada.")
        Catch ex As Exception
            Dim MsErr As String = String.Format("{0}{1}", ex.Message, vbCrLf)

            RspHTTP_Escr(Context, MsErr)
        End Try
    End Sub

    ''' <summary>
    ''' Landing page showing the logo, current time and the application's major.minor.build version;
    ''' its assets are fetched from the Base folder through the static-file path.
    ''' </summary>
    Private Sub Cmd_Home(ByRef Context As Net.HttpListenerContext)
        Dim rsp As New StringBuilder
        Dim Pfj As String = "http://" + Context.Request.LocalEndPoint.ToString + "/"

        rsp.AppendLine("<!DOCTYPE html")

        rsp.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml"">")

        rsp.AppendLine("<head>")
        rsp.AppendLine("<title>Ventora - STL Servidor Web (WebSvc)</title>")
        rsp.AppendLine("")
        rsp.AppendFormat("<link rel='stylesheet' type='text/css' href='{0}Base/Base.css'>", Pfj)
        rsp.AppendFormat("<link rel='icon' type='image/png' href='{0}Base/Dalrenix.png'>", Pfj)
        rsp.AppendLine("</head>")

        rsp.AppendLine("<body class='cont'>")
        rsp.AppendLine("<span>")
        rsp.AppendLine("<p class='Encabezado1'>")
        rsp.AppendLine("STL Servidor Web")
        rsp.AppendLine("</p>")
        rsp.AppendLine("</span>")
        rsp.AppendLine("<div style='width:100%'>")
        rsp.AppendLine("<div class='centrado'>")
        rsp.AppendFormat("<img id='LogoImg' alt='logo' src='{0}Base/Dalrenix Informatica Logo 300x85.png' width='150' height='85'/>", Pfj)
        rsp.AppendLine("<br/>")
        rsp.AppendLine("")

        rsp.AppendFormat("{0:dd/MM/yyyy hh:mm:ss}", Now.ToString)
        rsp.AppendLine("<br/>")
        rsp.AppendFormat("Versión: {0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)

        rsp.AppendLine("</div>")
        rsp.AppendLine("</div>")

        rsp.AppendLine("</body>")

        rsp.AppendLine("</html>")

        RspHTTP_Escr(Context, rsp.ToString)
    End Sub

    ''' <summary>
    ''' "Dir" is required and a missing key throws to the request handler. "Flt" is an optional
    ''' wildcard pattern, defaulting to "*.*".
    ''' </summary>
    Private Sub Cmd_List(ByRef Context As Net.HttpListenerContext, ByVal PmtDic As Dictionary(Of String, String))
        Dim rsp As New StringBuilder
        Dim WildCards As String = "*.*"
        Dim PthDir As String

        PthDir = PmtDic("Dir")

        If PmtDic.ContainsKey("Flt") Then
            WildCards = PmtDic("Flt")
        Else
            WildCards = "*.*"
        End If

        rsp.Append(Dir_Pro(Context, PthDir, WildCards))

        RspHTTP_Escr(Context, rsp.ToString)
    End Sub

    ''' <summary>
    ''' Records a signal-log entry in the database from request parameters and replies "1" on
    ''' success or the error text on failure. All parameters are required, and the two timestamps
    ''' must match the pattern "yyyyMMdd hh:mm:ss tt" with a 12-hour clock and an AM/PM designator
    ''' in the invariant culture.
    ''' </summary>
    Private Sub Cmd_LogSnlStlAnx(ByRef Context As Net.HttpListenerContext, ByVal PmtDic As Dictionary(Of String, String))
        Dim BdNbrPbc As String
        Dim BdNbrScp As String
        Dim CnxStr As String
        Dim Err As Exception = Nothing
        Dim NomGrb As String = ""
        Dim Mns As String
        Dim StFinTbjSnl As Integer
        Dim StmFin As DateTime
        Dim StmFinTxt As String
        Dim StmIni As DateTime
        Dim StmIniTxt As String
        Dim TipPbc As Integer

        Try
            Dim DatRegCls As CnxStrIfo

            ' -----| Obtiene información con la cadena de conexión
            DatRegCls = DatReg_CnxStrIfo_Obt()

            CnxStr = SQL.CnxStr_Obt(DatRegCls)

            BdNbrPbc = PmtDic("BdPbc")
            ' NomGrb is updated after each successful read, so on failure the log label names the
            ' last parameter that was read before the one that failed.
            NomGrb = "BdPbc"

            BdNbrScp = PmtDic("BdScp")
            NomGrb = "BdScp"

            Mns = PmtDic("Mns")
            NomGrb = "Mns"

            StFinTbjSnl = CInt(PmtDic("StFinTbjSnl"))
            NomGrb = "StFinTbjSnl"

            StmFinTxt = PmtDic("StmFin")
            NomGrb = "StmFin"

            StmFin = DateTime.ParseExact(StmFinTxt, "yyyyMMdd hh:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)

            StmIniTxt = PmtDic("StmIni")
            NomGrb = "StmIni"

            StmIni = DateTime.ParseExact(StmIniTxt, "yyyyMMdd hh:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)

            TipPbc = CInt(PmtDic("TipPbc"))
            NomGrb = "TipPbc"

            SQL.LogTbjSnlIfo_Anx(BdNbrPbc, BdNbrPbc, BdNbrScp, Mns, StFinTbjSnl, StmFin, StmIni, TipPbc, Glb.wenTipTbjSnl_Enum.NtfStl, CnxStr, Err)

            ' The database routine reports failure through its Err output argument rather than
            ' throwing, so it is rethrown here to reach the same logging and reply path.
            If Not IsNothing(Err) Then Throw Err

            RspHTTP_Escr(Context, 1)
        Catch ex As Exception
            Logger.WriteToErrorLog(ex.Message, "LogSnlStlAnx - " + NomGrb, ex.StackTrace)

            Dim MsErr As String = String.Format("{0}{1}", ex.Message, vbCrLf)

            RspHTTP_Escr(Context, MsErr)
        End Try
    End Sub

    ''' <summary>
    ''' Builds connection details from four registry values, decrypting user and password only when
    ''' they are non-blank. If anything fails, the error is logged and whatever was read so far is
    ''' still returned, with unread fields left as empty strings.
    ''' </summary>
    Public Shared Function DatReg_CnxStrIfo_Obt() As CnxStrIfo
        Dim NomBd As String = ""
        Dim NomSrvBd As String = ""
        Dim PswBd As String = ""
        Dim UsrBd As String = ""

        Try
            NomBd = Reg.RegKey_Obt("NomBd", "")
            NomSrvBd = Reg.RegKey_Obt("NomSrvBd", "")

            UsrBd = Reg.RegKey_Obt("UsrBd", "")

            If Trim(UsrBd) <> "" Then UsrBd = Encrypt.GE_Encrypt.Decrypt_Txt(UsrBd)

            PswBd = Reg.RegKey_Obt("PswBd", "")

            If Trim(PswBd) <> "" Then PswBd = Encrypt.GE_Encrypt.Decrypt_Txt(PswBd)
        Catch ex As Exception
            Logger.WriteToErrorLog(ex.Message, "DatRegPbc_Obt", ex.StackTrace)
        End Try

        Return New CnxStrIfo(NomSrvBd, NomBd, UsrBd, PswBd)
    End Function

    ''' <summary>
    ''' Renders a directory listing as HTML: subfolders first, each linking back to "list" with the
    ''' folder's URL-encoded full path, then files in the top level only that match WildCards, each
    ''' linking to "archobt". Links are absolute, built from the request's Host header.
    ''' </summary>
    Private Function Dir_Pro(ByRef context As Net.HttpListenerContext, ByVal PthDir As String, ByVal WildCards As String)
        Dim Cmd As String
        Dim rsp As New StringBuilder
        Dim HstCmp As String

        HstCmp = context.Request.Headers.GetValues("Host")(0)

        If Not String.IsNullOrEmpty(HstCmp) Then
            Cmd = String.Format("http://{0}", HstCmp)
        Else
            Cmd = ""
        End If

        rsp.AppendLine("<!DOCTYPE html>")
        rsp.AppendLine("<html>")
        rsp.AppendLine("<head>")
        rsp.AppendFormat("<link rel='stylesheet' type='text/css' href='{0}/Base/Base.css'>", Cmd)
        rsp.AppendFormat("<link rel='icon' type='image/png' href='{0}/Base/Dalrenix.png'>", Cmd)
        rsp.AppendLine("</head>")
        rsp.AppendLine("  <body>")
        rsp.AppendLine("    <div class='content'>")
        rsp.AppendFormat("<h4><a href='{2}' class='btn btn-info'><span class='glyphicon glyphicon-home'></span></a> Contenido de {0}</h4>{1}", PthDir, vbCrLf, Cmd)
        rsp.AppendLine("<table class='table table-striped'>")

        rsp.AppendLine("<tr>")
        rsp.AppendLine("<th>&nbsp;</th><th>Nombre</th><th>Fecha</th><th>Tamaño</th><th>&nbsp;</th>")
        rsp.AppendLine("</tr>")

        For Each SubDir As String In My.Computer.FileSystem.GetDirectories(PthDir)
            Dim Lnk As String

            rsp.AppendLine("<tr>")
            rsp.AppendLine("<td>")
            rsp.AppendFormat("<img src='{0}/Base/Folder.png' alt='carpeta' height='16px' width='16px'/>", Cmd)
            rsp.AppendLine("<td>")
            rsp.AppendLine("<td>")

            Lnk = String.Format("<a href='{0}/list?Dir={1}'>{2}</a>", Cmd, Web.HttpUtility.UrlEncode(SubDir), My.Computer.FileSystem.GetName(SubDir))

            rsp.AppendLine(Lnk)
            rsp.AppendLine("</td>")
            rsp.AppendLine("<td>")
            rsp.AppendLine("&nbsp;")
            rsp.AppendLine("</td>")

            rsp.AppendLine("<td>")
            rsp.AppendLine("&nbsp;")
            rsp.AppendLine("</td>")
            rsp.AppendFormat("<td align='center'><a href='{0}/list?Dir={1}' class='btn btn-primary'></a></td>{2}", Cmd, Web.HttpUtility.UrlEncode(SubDir), vbCrLf)

            rsp.AppendLine("  </td>")
            rsp.AppendLine("</tr>")
        Next

        ' SearchTopLevelOnly keeps the listing to one level; deeper folders are reached by
        ' following their links.
        For Each PthArch As String In My.Computer.FileSystem.GetFiles(PthDir, FileIO.SearchOption.SearchTopLevelOnly, WildCards)
            Dim NomArch As String = My.Computer.FileSystem.GetName(PthArch)
            Dim fInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PthArch)

            rsp.AppendLine("<tr>")
            rsp.AppendLine("<td>")
            rsp.AppendFormat("<img src='{0}/Base/Document.png' alt='archivo' height='16px' width='16px' />", Cmd)
            rsp.AppendLine("<td>")

            rsp.AppendFormat("<td><a href='{0}/archobt?Arch={1}'>{2}</a></td>{3}", Cmd, Web.HttpUtility.UrlEncode(Path.Combine(PthDir, NomArch)), NomArch, vbCrLf)

            rsp.AppendFormat("<td class='der'>{1}</td>{0}", vbCrLf, fInfo.CreationTime)
            ' File sizes are formatted by TamArch_Edt into Bytes, Kb, Mb or Gb.
            rsp.AppendFormat("<td class='der'>{1}</td>{0}", vbCrLf, TamArch_Edt(fInfo.Length))

            rsp.AppendLine("<td>&nbsp;</td>")

            rsp.AppendLine("</tr>")
        Next

        rsp.AppendLine("</table>")

        rsp.AppendLine("    </div>")
        rsp.AppendLine("  </body>")
        rsp.AppendLine("</html>")

        Return rsp.ToString
    End Function

    ''' <summary>
    ''' Maps a URL path to a file under _SvcWPth. Slashes become the platform separator, the path is
    ''' URL-decoded, and one leading separator is stripped so Path.Combine does not treat it as
    ''' rooted. The result is resolved with GetFullPath and accepted only if it stays inside the
    ''' folder and exists. For example, "/Base/Base.css" becomes "&lt;app folder&gt;/Base/Base.css",
    ''' while "/../x" resolves outside and returns False.
    ''' </summary>
    Private Function EsArch_Chk(ByVal Pth As String, ByRef NomArch As String) As Boolean
        Dim NomArchCht As String
        Dim PthArch As String = Web.HttpUtility.UrlDecode(Pth.Replace("/"c, Path.DirectorySeparatorChar))

        If PthArch.IndexOf(Path.DirectorySeparatorChar) = 0 Then
            PthArch = PthArch.Substring(1)
        End If

        NomArchCht = Path.GetFullPath(Path.Combine(_SvcWPth, PthArch))

        If NomArchCht.StartsWith(_SvcWPth + Path.DirectorySeparatorChar) AndAlso File.Exists(NomArchCht) Then
            NomArch = NomArchCht

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replies with "True" or "False", the string form of the Boolean, encoded with the system
    ''' default encoding.
    ''' </summary>
    Private Sub RspHTTP_Escr(ByRef context As Net.HttpListenerContext, ByVal EsOk As Boolean)
        Try
            Dim dats() As Byte = Encoding.Default.GetBytes(CStr(EsOk))

            context.Response.StatusCode = 200
            context.Response.OutputStream.Write(dats, 0, dats.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

            context.Response.StatusCode = 200
            context.Response.OutputStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the integer as decimal text, for example 1 becomes "1", which Cmd_LogSnlStlAnx
    ''' uses as its success marker.
    ''' </summary>
    Private Sub RspHTTP_Escr(ByRef context As Net.HttpListenerContext, ByVal Rsp As Integer)
        Try
            Dim dats() As Byte = Encoding.Default.GetBytes(CStr(Rsp))

            context.Response.StatusCode = 200
            context.Response.OutputStream.Write(dats, 0, dats.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

            context.Response.StatusCode = 200
            context.Response.OutputStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends text using the system default encoding, not UTF-8, so non-ASCII characters in pages
    ''' and messages depend on the host's code page.
    ''' </summary>
    Private Sub RspHTTP_Escr(ByRef context As Net.HttpListenerContext, ByVal Txt As String)
        Try
            Dim dats() As Byte = Encoding.Default.GetBytes(Txt)

            context.Response.StatusCode = 200
            context.Response.OutputStream.Write(dats, 0, dats.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

            context.Response.StatusCode = 200
            context.Response.OutputStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends raw bytes unchanged; as with the other overloads, closing the output stream completes
    ''' the response.
    ''' </summary>
    Private Sub RspHTTP_Escr(ByRef context As Net.HttpListenerContext, ByVal BytArr() As Byte)
        Try
            context.Response.StatusCode = 200
            context.Response.OutputStream.Write(BytArr, 0, BytArr.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)

            context.Response.StatusCode = 200
            context.Response.OutputStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The only path that ends the process: it stops the listener, then hides the tray icon so it
    ''' does not linger after exit, then exits the application.
    ''' </summary>
    Private Sub Sal()
        WebSvc_Det()

        _Tray.Visible = False

        Application.Exit()
    End Sub

    ''' <summary>
    ''' Recomputes which commands are enabled from the port text and listener state. Start is
    ''' enabled only with a non-empty port and no running listener, and Stop only while one runs.
    ''' The icons change only while _ws exists, since WebSvc_Det sets it to Nothing.
    ''' </summary>
    Private Sub Scr_Mdo()
        toolIniSvcW.Enabled = IIf(String.IsNullOrEmpty(txtPrto.Text) OrElse ((Not IsNothing(_ws)) AndAlso (_ws.IsRunning)), False, True)
        mnuIniSvcW.Enabled = toolIniSvcW.Enabled
        ctxIniSvcW.Enabled = toolIniSvcW.Enabled

        toolDetSvcW.Enabled = IIf(IsNothing(_ws) OrElse Not _ws.IsRunning, False, True)
        mnuDetSvcW.Enabled = toolDetSvcW.Enabled
        ctxDetSvcW.Enabled = toolDetSvcW.Enabled

        If Not IsNothing(_ws) Then
            If _ws.IsRunning Then
                _Tray.Icon = My.Resources.DalrenixPlay1
                Me.Icon = My.Resources.DalrenixPlay1
            Else
                _Tray.Icon = My.Resources.DalrenixStop1
                Me.Icon = My.Resources.DalrenixStop1
            End If
        End If
    End Sub

    Private Sub StMsg_Set(Optional ByVal Msg As String = "")
        lblStMsg.Text = Msg

        ' DoEvents lets the label repaint at once even when the caller keeps the UI thread busy
        ' afterwards.
        My.Application.DoEvents()
    End Sub

    Private Sub WebSvc_Ini()
        CFG_Crg()

        If IsNothing(_CFG) Then Return
        If IsNothing(_CFG.PrtoSvcW) Then Return

        _Pfj = String.Format("http://*:{0}/", _CFG.PrtoSvcW)
        _LstIPs = Gen.LocalHostIPs_Obt

        _LstPfj.Add(_Pfj)

        ' An existing listener object is reused; WebSvc_Det sets _ws to Nothing, so each start
        ' after a stop builds a new listener with the current prefix.
        If IsNothing(_ws) Then _ws = New DalrenixWS(_Pfj)

        If Not _ws.IsRunning Then _ws.Start()

        StMsg_Set("Servicio Web Iniciado")

        Scr_Mdo()
    End Sub

    Private Sub WebSvc_Det()
        If Not IsNothing(_ws) Then
            If _ws.IsRunning Then _ws.Stop()
        End If

        ' Clearing the reference after stopping is what forces WebSvc_Ini to build a new listener,
        ' so a changed port takes effect on the next start.
        _ws = Nothing

        StMsg_Set("Servicio Web Detenido")

        Scr_Mdo()
    End Sub

    ''' <summary>
    ''' Chooses a unit by size: values up to 1024 print as bytes and larger ones are divided by 1024
    ''' per unit step. For example, 1536 gives "1.5 Kb". A zero length prints with no digits because
    ''' the custom format has no zero placeholder, and sizes above the Gb range fall back to bytes.
    ''' </summary>
    Public Function TamArch_Edt(ByVal TamBytes As Long) As String
        Select Case TamBytes
            Case Is <= 1024
                Return String.Format("{0:#,###} Bytes", TamBytes)
            Case 1024 To 1048576
                Return String.Format("{0:#,###.0} Kb", TamBytes / 1024)
            Case 1048576 To 1073741824
                Return String.Format("{0:#,###.0} Mb", TamBytes / (1024 ^ 2))
            Case 1073741824 To 1099511627776
                Return String.Format("{0:#,###.0} Gb", TamBytes / (1024 ^ 3))
            Case Else
                Return String.Format("{0:#,###} Bytes", TamBytes)
        End Select
    End Function

    Private Sub Tray_Set()
        _Tray.Icon = My.Resources.Dalrenix1
        _Tray.ContextMenuStrip = ctxMnu
        ' The tooltip lists the local IPs and is cut to 63 characters, the length NotifyIcon
        ' accepts for its text.
        _Tray.Text = Strings.Left(LstIP_Arm() + " Servicio Web Dalrenix", 63)
        _Tray.Visible = True

        Scr_Mdo()
    End Sub

    ''' <summary>
    ''' Shows the tray icon before leaving the taskbar, so the window stays reachable through the
    ''' tray double-click or its context menu.
    ''' </summary>
    Private Sub WinMin()
        Tray_Set()

        Me.ShowInTaskbar = False

        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Restores the normal window state and shows it in the taskbar; the tray icon stays visible.
    ''' </summary>
    Private Sub WinRst()
        Me.WindowState = FormWindowState.Normal
        Me.Visible = True

        Me.ShowInTaskbar = True
    End Sub

    ''' <summary>
    ''' Joins the addresses with Sep between them and none at the ends, for example two addresses A
    ''' and B give "A, B".
    ''' </summary>
    Private Function LstIP_Arm(Optional ByVal Sep As String = ", ") As String
        Dim LstIP As String = ""
        Dim SepAct As String = ""

        If IsNothing(_LstIPs) Then Return ""

        For Each IP As Net.IPAddress In _LstIPs
            LstIP += SepAct + IP.ToString
            SepAct = Sep
        Next

        Return LstIP
    End Function
End Class
