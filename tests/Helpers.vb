Imports System.Net
Imports System.Net.Sockets
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program as its user and its clients do: the main window through its controls, the
''' services through sockets on loopback, all with the program's own strings.
''' </summary>
Module Helpers

    Function S(ByVal id As Integer) As String
        Return EncodedStrings.LoadString(id)
    End Function

    ''' <summary>
    ''' Drops the launcher's stored settings, so the window starts from its defaults.
    ''' </summary>
    Sub ResetSettings()
        AppContext.Initialize()
        Try
            DeleteSetting(AppContext.ApplicationName)
        Catch ex As ArgumentException
        End Try
    End Sub

    Function OpenWindow() As frmMain
        Dim form As New frmMain()
        form.Show()
        Return form
    End Function

    Function Find(Of T As Control)(ByVal form As Form, ByVal id As Integer) As T
        Return CType(form.Controls.Find(S(id), True)(0), T)
    End Function

    ''' <summary>
    ''' Shows the tab that holds the button, then clicks it.
    ''' </summary>
    Sub Click(ByVal form As Form, ByVal id As Integer)
        Dim button As Button = Find(Of Button)(form, id)
        Dim page As Control = button.Parent
        Do Until TypeOf page Is TabPage
            page = page.Parent
        Loop
        CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
        button.PerformClick()
    End Sub

    ''' <summary>
    ''' Opens the window with default settings and starts the services entry: every service on
    ''' the loopback address.
    ''' </summary>
    Function StartServices() As frmMain
        ResetSettings()
        Dim form As frmMain = OpenWindow()
        Click(form, -503802587)
        Return form
    End Function

    ''' <summary>
    ''' A client of one of the services.
    ''' </summary>
    Class Client
        Implements IDisposable

        Public ReadOnly Connection As TcpClient

        Sub New(ByVal port As Integer, Optional ByVal localAddress As String = "127.0.0.1")
            Connection = New TcpClient(New IPEndPoint(IPAddress.Parse(localAddress), 0))
            Connection.Connect(IPAddress.Loopback, port)
            Connection.ReceiveTimeout = 5000
        End Sub

        ''' <summary>
        ''' The bytes of the next reply; none when the service closed the connection.
        ''' </summary>
        Function ReceiveBytes() As Byte()
            Dim buffer(4095) As Byte
            Dim count As Integer = Connection.GetStream().Read(buffer, 0, buffer.Length)
            ReDim Preserve buffer(count - 1)
            Return buffer
        End Function

        Function Receive() As String
            Return Encoding.UTF8.GetString(ReceiveBytes())
        End Function

        Sub Send(ByVal data() As Byte)
            Connection.GetStream().Write(data, 0, data.Length)
        End Sub

        Function Ask(ByVal request As String) As String
            Send(Encoding.UTF8.GetBytes(request))
            Return Receive()
        End Function

        Sub Dispose() Implements IDisposable.Dispose
            Connection.Close()
        End Sub

    End Class

End Module
