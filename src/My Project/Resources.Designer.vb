Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("Dalrenix.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property Dalrenix1() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Dalrenix1"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DalrenixPlay1() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DalrenixPlay1"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DalrenixStop1() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DalrenixStop1"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
