<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as its users start it: its own Main runs on a thread of its own, whose message loop
''' drives the forms and timers. The default instances belong to that thread, so tests reach them
''' through it.
''' </summary>
Module TheProgram
    Private started As Dallevio.frmMain

    ''' <summary>The running program's frmMain default instance; the first call starts the program.</summary>
    Function MainWindow() As Dallevio.frmMain
        SyncLock GetType(TheProgram)
            If started Is Nothing Then
                Dim ui As New Thread(Sub() Dallevio.My.MyApplication.Main(New String() {}))
                ui.SetApartmentState(ApartmentState.STA)
                ui.IsBackground = True
                ui.Start()
                Assert.True(WaitUntil(Function() Application.OpenForms.OfType(Of Dallevio.frmMain).Any(Function(f) f.Visible AndAlso f.IsHandleCreated)))
                started = Application.OpenForms.OfType(Of Dallevio.frmMain).First()
                ' frmMain_Load has run once it has hidden the server window again.
                Dim loaded = Function() Not Dallevio.My.MyProject.Forms.FrmServer.Visible AndAlso Dallevio.My.MyProject.Forms.FrmServer.TimerLogbook.Enabled
                Assert.True(WaitUntil(Function() started.Invoke(loaded)))
            End If
            Return started
        End SyncLock
    End Function

    Function OnUi(Of T)(f As Func(Of T)) As T
        Return MainWindow().Invoke(f)
    End Function

    Sub OnUi(a As Action)
        MainWindow().Invoke(a)
    End Sub

    ''' <summary>The FrmServer default instance as the program's own thread sees it.</summary>
    Function Server() As Dallevio.FrmServer
        Return OnUi(Function() Dallevio.My.MyProject.Forms.FrmServer)
    End Function

    Function MainList() As String()
        Return OnUi(Function() MainWindow().listConnections.Items.Cast(Of String).ToArray())
    End Function

    ''' <summary>Polls the condition until it holds, for at most the given seconds.</summary>
    Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim deadline = Now.AddSeconds(seconds)
        While Now < deadline
            Try
                If condition() Then Return True
            Catch ex As Exception
            End Try
            Thread.Sleep(50)
        End While
        Return False
    End Function
End Module

''' <summary>A device played by a test: a socket that frames its messages as the program does.</summary>
Class Device
    Implements IDisposable

    Private ReadOnly client As Net.Sockets.TcpClient
    Private buffer As String = ""
    Public Closed As Boolean = False

    Sub New()
        MainWindow()
        client = New Net.Sockets.TcpClient("127.0.0.1", 8001)
    End Sub

    Shared Function Frame(body As String) As String
        Return "{" & Now.ToString("yyyyMMddHHmmssfff") & body.Length.ToString("0000000") & body & "}"
    End Function

    Shared Function Body(message As String) As String
        Return If(message Is Nothing, Nothing, message.Substring(25, message.Length - 26))
    End Function

    Sub Write(raw As String)
        Dim bytes = Text.Encoding.UTF8.GetBytes(raw)
        client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    Sub Send(body As String)
        Write(Frame(body))
    End Sub

    ''' <summary>The next whole framed message, or Nothing when none comes in time or the server closed.</summary>
    Function Receive(Optional milliseconds As Integer = 5000) As String
        client.ReceiveTimeout = milliseconds
        Do
            If buffer.Length >= 25 AndAlso buffer.Length >= 26 + CInt(buffer.Substring(18, 7)) Then
                Dim message = buffer.Substring(0, 26 + CInt(buffer.Substring(18, 7)))
                buffer = buffer.Substring(message.Length)
                Return message
            End If
            Dim bytes(4095) As Byte
            Dim count As Integer
            Try
                count = client.GetStream().Read(bytes, 0, bytes.Length)
            Catch ex As IOException
                Return Nothing
            End Try
            If count = 0 Then
                Closed = True
                Return Nothing
            End If
            buffer &= Text.Encoding.UTF8.GetString(bytes, 0, count)
        Loop
    End Function

    ''' <summary>The body of the next message that is not an OK reply.</summary>
    Function Request(Optional milliseconds As Integer = 5000) As String
        Do
            Dim message = Body(Receive(milliseconds))
            If message Is Nothing OrElse Not message.StartsWith("OK:") Then Return message
        Loop
    End Function

    Sub Hello(id As String)
        Send("H:" & id & ",test")
        Assert.StartsWith("OK:", Body(Receive()))
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        client.Close()
    End Sub
End Class
