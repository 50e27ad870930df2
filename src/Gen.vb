''' <summary>
''' String helpers that split a request URL into path and query, read query or form parameters and
''' the media type, and list this machine's IPv4 addresses.
''' </summary>
Public Module Gen
    Public Function Pth_Obt(ByVal Url As String) As String
        ' A URL without '?' comes back whole; "/list?Dir=a" gives "/list".
        Return Url.Split("?"c)(0)
    End Function

    Public Function QryStr_Obt(ByVal Url As String) As String
        Dim Pos As Integer = Url.IndexOf("?"c)

        ' Pos + 1 skips the '?', so "/x?" yields an empty string, the same as a URL with no '?'.
        Return If(Pos < 0, "", Url.Substring(Pos + 1))
    End Function

    Public Function ContentType_Obt(ByVal CntTyp As String) As String
        ' Keeps the media type before any parameters: "Text/HTML; charset=utf-8" gives
        ' "text/html".
        Return Trim(Split(CntTyp, ";")(0)).ToLower
    End Function

    Public Function DicPmt_Obt(ByVal QryStr As String) As Dictionary(Of String, String)
        Dim PmtDic As New Dictionary(Of String, String)

        For Each Pmt As String In QryStr.Split(New Char() {"&"c}, StringSplitOptions.RemoveEmptyEntries)
            ' The limit of 2 keeps any later '=' inside the value; a name without '=' gets its
            ' value from ElementAtOrDefault as Nothing, and a repeated name keeps its last value.
            Dim NomVal() As String = Pmt.Split(New Char() {"="c}, 2)

            PmtDic(Web.HttpUtility.UrlDecode(NomVal(0))) = Web.HttpUtility.UrlDecode(NomVal.ElementAtOrDefault(1))
        Next

        Return PmtDic
    End Function

    Public Function LocalHostIPs_Obt() As List(Of Net.IPAddress)
        Return (From Nic In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                From Uni In Nic.GetIPProperties.UnicastAddresses
                Where Uni.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork
                Select Uni.Address).ToList
    End Function
End Module
