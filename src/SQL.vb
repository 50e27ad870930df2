Imports MySqlConnector

Public Module SQL
    ''' <summary>
    ''' The builder formats each value into the connection string, so nothing is joined as text by
    ''' hand.
    ''' </summary>
    Public Function CnxStr_Obt(ByVal CnxIfo As CnxStrIfo) As String
        Dim CnxStrBld As New MySqlConnectionStringBuilder

        CnxStrBld.Server = CnxIfo.NomSrvBd
        CnxStrBld.Database = CnxIfo.NomBd
        CnxStrBld.UserID = CnxIfo.UsrBd
        CnxStrBld.Password = CnxIfo.PswBd

        Return CnxStrBld.ConnectionString
    End Function

    ''' <summary>
    ''' Inserts one LogTbjSnl row; a failure does not throw but comes back in Err, which is set only
    ''' in the Catch, so callers pass Nothing and check it afterwards.
    ''' </summary>
    Public Sub LogTbjSnlIfo_Anx(ByVal BdNbr As String, ByVal BdNbrPbc As String, ByVal BdNbrScp As String, ByVal Mns As String, ByVal StFinTbjSnl As Integer, ByVal StmFin As DateTime, ByVal StmIni As DateTime, ByVal TipPbc As Integer, ByVal TipTbjSnl As wenTipTbjSnl_Enum, ByVal CnxStr As String, ByRef Err As Exception)
        Try
            Using Cnx As New MySqlConnection(CnxStr)
                Dim Cmd As New MySqlCommand("INSERT INTO LogTbjSnl (BdNbr, BdNbrPbc, BdNbrScp, Mns, StFinTbjSnl, StmFin, StmIni, TipPbc, TipTbjSnl) VALUES (@BdNbr, @BdNbrPbc, @BdNbrScp, @Mns, @StFinTbjSnl, @StmFin, @StmIni, @TipPbc, @TipTbjSnl)", Cnx)

                Cmd.Parameters.AddWithValue("@BdNbr", BdNbr)
                Cmd.Parameters.AddWithValue("@BdNbrPbc", BdNbrPbc)
                Cmd.Parameters.AddWithValue("@BdNbrScp", BdNbrScp)
                Cmd.Parameters.AddWithValue("@Mns", Mns)
                Cmd.Parameters.AddWithValue("@StFinTbjSnl", StFinTbjSnl)
                Cmd.Parameters.AddWithValue("@StmFin", StmFin)
                Cmd.Parameters.AddWithValue("@StmIni", StmIni)
                Cmd.Parameters.AddWithValue("@TipPbc", TipPbc)
                ' The enum goes in as its Integer, so NtfStl is stored as 0.
                Cmd.Parameters.AddWithValue("@TipTbjSnl", CInt(TipTbjSnl))

                ' Opening inside the Try means an unreachable server or an unknown database also
                ' lands in Err; Using closes the connection either way.
                Cnx.Open()
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Err = ex
        End Try
    End Sub
End Module
