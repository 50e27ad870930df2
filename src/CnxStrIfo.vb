''' <summary>
''' Carries server, database, user and password, set once by the constructor, for SQL.CnxStr_Obt to
''' build a connection string.
''' </summary>
Public Class CnxStrIfo
    Public NomSrvBd As String
    Public NomBd As String
    Public UsrBd As String
    Public PswBd As String

    Public Sub New(ByVal NomSrvBd As String, ByVal NomBd As String, ByVal UsrBd As String, ByVal PswBd As String)
        Me.NomSrvBd = NomSrvBd
        Me.NomBd = NomBd
        Me.UsrBd = UsrBd
        Me.PswBd = PswBd
    End Sub
End Class
