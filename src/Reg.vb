''' <summary>
''' Reads a value under the current user's program key, giving Dflt when either the key or the value
''' is absent.
''' </summary>
Public Module Reg
    Public Function RegKey_Obt(ByVal Nom As String, ByVal Dflt As String) As String
        Return If(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Dalrenix", Nom, Dflt), Dflt)
    End Function
End Module
