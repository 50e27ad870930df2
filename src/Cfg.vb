Imports System.Xml.Serialization

''' <summary>
''' Public fields are what XmlSerializer writes and reads; a new instance starts with EsAutoIni
''' False and PrtoSvcW "8080".
''' </summary>
Public Class Cfg
    Public EsAutoIni As Boolean
    Public PrtoSvcW As String = "8080"

    Public Sub Sz(ByVal NomArch As String)
        ' FileMode.Create replaces any existing file, so the XML holds only this instance's public
        ' fields.
        Using Fs As New IO.FileStream(NomArch, IO.FileMode.Create)
            Call New XmlSerializer(GetType(Cfg)).Serialize(Fs, Me)
        End Using
    End Sub

    Public Function Dz(ByVal NomArch As String) As Cfg
        ' With no file the caller gets this same instance and its defaults; otherwise it gets a
        ' new deserialized Cfg, and Me is left unchanged.
        If Not IO.File.Exists(NomArch) Then Return Me

        Using Fs As New IO.FileStream(NomArch, IO.FileMode.Open, IO.FileAccess.Read)
            Return CType(New XmlSerializer(GetType(Cfg)).Deserialize(Fs), Cfg)
        End Using
    End Function
End Class
