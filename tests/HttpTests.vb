Imports MySqlConnector

' The form, started with auto-start on a free port, answers every request of these tests.
Public Class SvcWebFixture
    Implements IDisposable

    ''' <summary>
    ''' Picked before the form opens and written into CFG.xml with auto-start on, so the service is
    ''' expected to answer on this port for the whole class.
    ''' </summary>
    Public ReadOnly Prto As String = PrtoLbr()
    Public ReadOnly Frm As frmSTL_SvcWeb

    Public Sub New()
        ' CFG.xml is written before the form is opened, so the form finds this port and auto-start
        ' already set.
        CFG_Escr(Prto, True)
        Frm = Frm_Abr()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both steps run through Ejec on the forms' thread, stopping the service before the form
        ' is disposed.
        Ejec(AddressOf Frm.toolDetSvcW.PerformClick)
        Ejec(AddressOf Frm.Dispose)
    End Sub
End Class

''' <summary>
''' xUnit builds one SvcWebFixture for the class and hands it to each test instance, so every test
''' talks to the same running service over loopback.
''' </summary>
Public Class HttpTests
    Implements IClassFixture(Of SvcWebFixture)

    ' The registry values that name the test database (.ci/run makes it); "stl" encrypted as the stand-in does.
    Private Const UsrPswCif As String = "X+ZFS7SC2W2fp/wGD3N2nw=="
    ''' <summary>
    ''' Base address with no trailing slash; each route is appended starting with "/".
    ''' </summary>
    Private ReadOnly _Url As String

    Public Sub New(ByVal Fxt As SvcWebFixture)
        _Url = "http://127.0.0.1:" & Fxt.Prto
    End Sub

    Private Function Obt(ByVal Rut As String) As String
        ' Any non-success status surfaces as a WebException from DownloadString; tests that expect
        ' an error status catch it.
        Return Cli.DownloadString(_Url & Rut)
    End Function

    <Fact>
    Public Sub Inicio_MuestraTituloLogoYVersion()
        Dim Rsp As String = Obt("/")

        Assert.Contains("STL Servidor Web", Rsp)
        Assert.Contains("Base/Dalrenix Informatica Logo 300x85.png", Rsp)
        Assert.Contains("Versión: 1.0.0", Rsp)
    End Sub

    <Fact>
    Public Sub ArchivosDeLaCarpeta_SeSirven()
        ' The file is read straight from the program's folder to compare with what the service
        ' sends.
        Dim NomArchCss As String = IO.Path.Combine(DirPrg, "Base", "Base.css")

        ' Open in another program (read only), the file is still served.
        Using Abierto As IO.FileStream = IO.File.Open(NomArchCss, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' The file is held open with FileShare.Read, so the service can serve it only by
            ' opening it for reading with read sharing.
            Assert.Equal(IO.File.ReadAllText(NomArchCss), Obt("/Base/Base.css"))
        End Using

        ' %20 encodes the spaces in the name; decoding the bytes as an image checks that binary
        ' content arrives intact, 300 pixels wide.
        Using Img As New Bitmap(New IO.MemoryStream(Cli.DownloadData(_Url & "/Base/Dalrenix%20Informatica%20Logo%20300x85.png")))
            Assert.Equal(300, Img.Width)
        End Using

        ' A path that leaves the program's folder names no file of it: here /stsobt answers.
        Dim PthDir As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
        IO.Directory.CreateDirectory(PthDir)
        IO.File.WriteAllText(IO.Path.Combine(PthDir, "stsobt"), "fuera")
        ' The escaped temp path does not lead into the program's folder, so the reply is "True"
        ' from /stsobt and not the temp file's "fuera".
        Assert.Equal("True", Obt("/" & Uri.EscapeDataString(PthDir) & "/stsobt"))
    End Sub

    <Fact>
    Public Sub List_MuestraCarpetasYArchivos_ConFiltro()
        ' The folder name "R&D" must be URL-encoded, else the '&' would split the query, leaving
        ' Dir ending in "R" and an extra parameter "D".
        Dim PthDir As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString, "R&D")

        IO.Directory.CreateDirectory(IO.Path.Combine(PthDir, "Sub"))
        IO.File.WriteAllText(IO.Path.Combine(PthDir, "a.txt"), "hola")
        IO.File.WriteAllText(IO.Path.Combine(PthDir, "b.log"), "")

        Dim Rsp As String = Obt("/list?Dir=" & Web.HttpUtility.UrlEncode(PthDir))
        ' Links are absolute with the service URL, and each child path is joined with '/' and
        ' form-encoded, e.g. Dir=PthDir/Sub.
        Assert.Contains(String.Format("<a href='{0}/list?Dir={1}'>Sub</a>", _Url, Web.HttpUtility.UrlEncode(PthDir & "/Sub")), Rsp)
        Assert.Contains(String.Format("<a href='{0}/archobt?Arch={1}'>a.txt</a>", _Url, Web.HttpUtility.UrlEncode(PthDir & "/a.txt")), Rsp)
        ' a.txt holds "hola", written by WriteAllText as 4 bytes, so its size shows as "4 Bytes".
        Assert.Contains("4 Bytes", Rsp)
        Assert.Contains("b.log", Rsp)

        ' Flt is a file-name pattern: *.txt keeps a.txt and drops b.log.
        Rsp = Obt("/list?Dir=" & Web.HttpUtility.UrlEncode(PthDir) & "&Flt=*.txt")
        Assert.Contains("a.txt", Rsp)
        Assert.DoesNotContain("b.log", Rsp)
    End Sub

    <Fact>
    Public Sub ArchObt_DescargaElArchivo_O404()
        Dim NomArch As String = IO.Path.GetTempFileName

        IO.File.WriteAllText(NomArch, "contenido")
        ' Open in another program (read only), the file is still downloaded.
        Using Abierto As IO.FileStream = IO.File.Open(NomArch, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read), WC As Net.WebClient = Cli()
            ' The reply body is the file's text, and Content-disposition names it as an attachment
            ' by file name only, without the folder.
            Assert.Equal("contenido", WC.DownloadString(_Url & "/archobt?Arch=" & NomArch))
            Assert.Equal("attachment; filename=" & IO.Path.GetFileName(NomArch), WC.ResponseHeaders("Content-disposition"))
        End Using

        ' Once the file is deleted the same request must fail with status 404.
        IO.File.Delete(NomArch)
        Dim Err As Net.WebException = Assert.Throws(Of Net.WebException)(Function() Obt("/archobt?Arch=" & NomArch))
        Dim Rsp As Net.HttpWebResponse = Err.Response
        Assert.Equal(404, CInt(Rsp.StatusCode))
        ' The 404 body quotes the full path as it was requested.
        Assert.Equal(String.Format("Archivo '{0}' no encontrado.", NomArch), New IO.StreamReader(Rsp.GetResponseStream).ReadToEnd)
    End Sub

    <Fact>
    Public Sub Cfg_MuestraLaConfiguracion_YCfgGrdLaGuarda()
        Dim Rsp As String = Obt("/cfg")

        ' The port box shows what CFG.xml holds, and auto-start, set on by the fixture, renders as
        ' checked.
        Assert.Contains("id='txtPrto' value='" & New Cfg().Dz(NomArchCFG).PrtoSvcW & "'", Rsp)
        Assert.Contains("id='chkEsAutoIni' checked>", Rsp)

        Using WC As Net.WebClient = Cli()
            WC.Headers(Net.HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            ' A form post with no chkEsAutoIni field, as a browser sends for an unchecked box,
            ' must save auto-start as False and the port as 7070.
            Assert.Equal("Configuración guardada.", WC.UploadString(_Url & "/CfgGrd", "txtPrto=7070&CmdGrd=Guardar"))
        End Using
        ' Reading CFG.xml back shows that /CfgGrd writes the file and does not only answer.
        Dim CFG As Cfg = New Cfg().Dz(NomArchCFG)
        Assert.Equal("7070", CFG.PrtoSvcW)
        Assert.False(CFG.EsAutoIni)
    End Sub

    <Fact>
    Public Sub StsObt_ContestaTrue()
        Assert.Equal("True", Obt("/stsobt"))
    End Sub

    ''' <summary>
    ''' Writes the registry values the service reads to build its database connection; user and
    ''' password get the same encrypted constant.
    ''' </summary>
    Private Sub BdReg_Set(ByVal NomBd As String)
        Dim Clv As String = "HKEY_CURRENT_USER\Software\Dalrenix"

        Microsoft.Win32.Registry.SetValue(Clv, "NomSrvBd", "localhost")
        Microsoft.Win32.Registry.SetValue(Clv, "NomBd", NomBd)
        Microsoft.Win32.Registry.SetValue(Clv, "UsrBd", UsrPswCif)
        Microsoft.Win32.Registry.SetValue(Clv, "PswBd", UsrPswCif)
    End Sub

    Private Function LogSnl(ByVal Mns As String, ByVal StmFin As String) As String
        ' Mns and StmFin go in unescaped, so callers pass them ready for the URL; %20 is a space,
        ' making StmIni "20261216 09:00:00 AM".
        Return Obt("/logsnl?BdPbc=Pbc&BdScp=Scp&Mns=" & Mns & "&StFinTbjSnl=2&StmFin=" & StmFin & "&StmIni=20261216%2009:00:00%20AM&TipPbc=3")
    End Function

    <Fact>
    Public Sub LogSnl_EscribeElRegistro()
        ' A fresh GUID as the message lets the check find exactly this row.
        Dim Mns As String = Guid.NewGuid.ToString

        BdReg_Set("STL")
        ' A successful insert is answered with "1".
        Assert.Equal("1", LogSnl(Mns, "20261216%2009:30:00%20PM"))

        ' Reads back straight from the database, outside the service.
        Using Cnx As New MySqlConnection("Server=localhost;Database=STL;User ID=stl;Password=stl")
            Cnx.Open()
            Dim Cmd As New MySqlCommand("SELECT BdNbr, BdNbrPbc, BdNbrScp, StFinTbjSnl, StmFin, StmIni, TipPbc, TipTbjSnl FROM LogTbjSnl WHERE Mns = @Mns", Cnx)
            Cmd.Parameters.AddWithValue("@Mns", Mns)
            Using Rdr As MySqlDataReader = Cmd.ExecuteReader
                Assert.True(Rdr.Read)
                ' StmFin "20261216 09:30:00 PM" comes back as 21:30 and is formatted invariantly
                ' as "12/16/2026 21:30:00"; BdNbr repeats BdPbc, and TipTbjSnl is 0, NtfStl.
                Assert.Equal({"Pbc", "Pbc", "Scp", "2", "12/16/2026 21:30:00", "12/16/2026 09:00:00", "3", "0"},
                             Enumerable.Range(0, 8).Select(Function(Col) String.Format(Globalization.CultureInfo.InvariantCulture, "{0}", Rdr(Col))))
                ' A second Read returning False proves only one row was written.
                Assert.False(Rdr.Read)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LogSnl_ContestaYRegistraLosErrores()
        Dim NomArchLog As String = IO.Path.Combine(DirPrg, "ErrorLog.txt")

        ' Deleting the log first means every entry read later comes from this test.
        IO.File.Delete(NomArchLog)
        BdReg_Set("NoExiste")
        ' An unknown database makes the insert fail, and the reply carries the error text, which
        ' names the database.
        Assert.Contains("NoExiste", LogSnl("m", "20261216%2009:30:00%20AM"))

        BdReg_Set("STL")
        ' A day-first date fails to parse, and the reply is the exception message followed by a
        ' line break.
        Assert.Equal("String was not recognized as a valid DateTime." & vbCrLf, LogSnl("m", "16/12/2026"))
        ' Leaving out StmIni gets a reply that names that parameter.
        Assert.Contains("'StmIni'", Obt("/logsnl?BdPbc=Pbc&BdScp=Scp&Mns=m&StFinTbjSnl=2&StmFin=20261216%2009:30:00%20AM"))

        Dim Log As String = IO.File.ReadAllText(NomArchLog)
        ' Each log title is "LogSnlStlAnx - " plus a parameter name, with the message on the next
        ' line as Logger lays it out.
        Assert.Contains("LogSnlStlAnx - TipPbc", Log)
        Assert.Contains("LogSnlStlAnx - StmFin", Log)
        Assert.Contains("LogSnlStlAnx - StmFin" & vbCrLf & "String was not recognized as a valid DateTime.", Log)
    End Sub
End Class
