''' <summary>
''' Wraps an HttpListener on one prefix and raises RequestReceived for each request. Start begins
''' the first asynchronous accept, and each callback queues the next accept before raising the
''' event, so new requests are accepted while a handler runs.
''' </summary>
Public Class DalrenixWS
    Private _Lst As New Net.HttpListener

    Public Event RequestReceived(sender As Object, context As Net.HttpListenerContext)

    Public Sub New(ByVal Pfj As String)
        _Lst.Prefixes.Add(Pfj)
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _Lst.IsListening
        End Get
    End Property

    Public Sub Start()
        _Lst.Start()
        _Lst.BeginGetContext(AddressOf Ctx_Rcb, Nothing)
    End Sub

    Public Sub [Stop]()
        _Lst.Close()
    End Sub

    Private Sub Ctx_Rcb(ByVal Rsl As IAsyncResult)
        ' A callback arriving after Stop returns here without ending or requeuing an accept.
        If Not _Lst.IsListening Then Return

        Dim Ctx As Net.HttpListenerContext = _Lst.EndGetContext(Rsl)

        _Lst.BeginGetContext(AddressOf Ctx_Rcb, Nothing)

        RaiseEvent RequestReceived(Me, Ctx)
    End Sub
End Class
