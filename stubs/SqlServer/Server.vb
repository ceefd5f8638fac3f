' Part of a stand-in for Microsoft SQL Server: the TCP host on 127.0.0.1, one thread per client connection.

Namespace SqlServerStandIn

    Public Class SqlServerHost
        Private ReadOnly _port As Integer
        Private ReadOnly _dataFolder As String
        Private ReadOnly _clients As New List(Of TcpClient)
        Private _listener As TcpListener
        Friend ReadOnly Login As String
        Friend ReadOnly Password As String
        Friend Engine As ISqlEngine

        ''' <summary>port 0 picks a free port; login and password are the one SQL login accepted.</summary>
        Public Sub New(port As Integer, dataFolder As String, login As String, password As String)
            _port = port : _dataFolder = dataFolder : Me.Login = login : Me.Password = password
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return If(_listener Is Nothing, _port, CType(_listener.LocalEndpoint, IPEndPoint).Port)
            End Get
        End Property

        Public Sub Start()
            If Engine Is Nothing Then Engine = New Engine(_dataFolder)
            ' Accepts connections on the loopback address only, whereas SQL Server listens on
            ' whichever addresses its network configuration enables.
            _listener = New TcpListener(IPAddress.Loopback, _port)
            _listener.Start()
            Dim accept As New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = "TDS accept"}
            accept.Start(_listener)
        End Sub

        Private Sub AcceptLoop(listener As Object)
            Try
                Do
                    Dim client = DirectCast(listener, TcpListener).AcceptTcpClient()
                    SyncLock _clients
                        _clients.Add(client)
                    End SyncLock
                    Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True, .Name = "TDS client"}
                    t.Start()
                Loop
            Catch ex As Exception
                ' the listener was stopped
            End Try
        End Sub

        Private Sub Serve(client As TcpClient)
            Try
                Call New TdsConnection(Me, client).Run()
            Catch ex As Exception
                client.Close()
            Finally
                SyncLock _clients
                    _clients.Remove(client)
                End SyncLock
            End Try
        End Sub

        ''' <summary>Stops listening and closes every client connection.</summary>
        Public Sub [Stop]()
            If _listener IsNot Nothing Then _listener.Stop()
            SyncLock _clients
                For Each c In _clients : c.Close() : Next
                _clients.Clear()
            End SyncLock
            Dim disposable = TryCast(Engine, IDisposable)
            If disposable IsNot Nothing Then disposable.Dispose()
            Engine = Nothing
        End Sub
    End Class

End Namespace
