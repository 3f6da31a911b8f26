Imports System.Text.RegularExpressions

Public Class ServerTests

    <Fact>
    Public Sub StartShowsMainWindowAndServerListensOn8001()
        ' MainWindow starts the program on its own thread on the first call, so the listener on
        ' port 8001 is up before the connect below.
        Dim main = MainWindow()
        Assert.Equal("Connected Arwells", OnUi(Function() main.lblList.Text))
        Dim serverWindow = Server()
        ' TheProgram waits until frmMain_Load has hidden the server window. Its three timers must
        ' still be running while it stays hidden.
        Assert.False(OnUi(Function() serverWindow.Visible))
        Assert.True(OnUi(Function() serverWindow.TimerConnectionsIN.Enabled AndAlso serverWindow.TimerConnectionsOUT.Enabled AndAlso serverWindow.TimerLogbook.Enabled))
        Using client As New Net.Sockets.TcpClient("127.0.0.1", 8001)
            Assert.True(client.Connected)
        End Using
    End Sub

    <Fact>
    Public Sub HelloAndPollAreAnsweredAndTheDeviceIsListed()
        Dim serverWindow = Server()
        Using arwell As New Device
            ' The hello is framed here so its 17-digit timestamp can be checked. The reply body
            ' "OK:" plus that timestamp is 3 + 17 = 20 characters, which gives the length field
            ' 0000020.
            Dim hello = Device.Frame("H:HELLO2,v1")
            arwell.Write(hello)
            Assert.Matches("^\{\d{17}0000020OK:" & hello.Substring(1, 17) & "\}$", arwell.Receive())
            arwell.Send("P:HELLO2,v1;SKIN=3")
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))
            ' ARCONidsOnline returns comma-separated ids. Splitting the string means an id that
            ' merely contains HELLO2 would not pass.
            Assert.Contains("HELLO2", OnUi(Function() serverWindow.ARCONidsOnline()).Split(","c))
            Assert.True(WaitUntil(Function() MainList().Contains("HELLO2")))
            ' The server window lists entries as "(nn) HELLO2", while the main window lists the
            ' bare id. Both update asynchronously, hence WaitUntil.
            Assert.True(WaitUntil(Function() OnUi(Function() serverWindow.listConnections.Items.Cast(Of String).Any(Function(i) Regex.IsMatch(i, "^\(\d\d\) HELLO2$")))))
        End Using
        Using arwell As New Device
            ' A fresh connection that sends only a lower-case poll, with no hello, is still
            ' answered and listed.
            arwell.Send("p:POLL2,v1;SKIN=1")
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))
            Assert.Contains("POLL2", OnUi(Function() serverWindow.ARCONidsOnline()).Split(","c))
        End Using
    End Sub

    <Fact>
    Public Sub ProtocolErrorsAreAnsweredOrDroppedAndTheConnectionGoesOn()
        Using arwell As New Device
            arwell.Hello("ERR3")
            ' A well-framed but unknown command is answered with the body "NOK:".
            arwell.Send("WHAT:1")
            Assert.Equal("NOK:", Device.Body(arwell.Receive()))

            ' Unframed bytes get no reply, and the poll after them is still answered, so the
            ' connection survives.
            arwell.Write("garbage")
            Assert.Null(arwell.Receive(500))
            arwell.Send("P:ERR3,x")
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))

            ' The length field "00000ab" is not numeric, so no reply comes.
            arwell.Write("{" & Now.ToString("yyyyMMddHHmmssfff") & "00000abP:ERR3,x}")
            Assert.Null(arwell.Receive(500))
            arwell.Send("P:ERR3,x")
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))

            ' An empty-body frame gets no reply. The two frames that follow arrive in a single
            ' write and are each answered.
            arwell.Write("{" & Now.ToString("yyyyMMddHHmmssfff") & "0000000}")
            Assert.Null(arwell.Receive(500))
            arwell.Write(Device.Frame("P:ERR3,one") & Device.Frame("P:ERR3,two"))
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))
            Assert.StartsWith("OK:", Device.Body(arwell.Receive()))

            ' The frame is cut after 10 characters, inside its timestamp. The reply echoes the
            ' whole frame's timestamp and is the only reply.
            Dim whole = Device.Frame("P:ERR3,split")
            arwell.Write(whole.Substring(0, 10))
            Thread.Sleep(300)
            arwell.Write(whole.Substring(10))
            Assert.Equal("OK:" & whole.Substring(1, 17), Device.Body(arwell.Receive()))
            Assert.Null(arwell.Receive(500))
            Assert.False(arwell.Closed)
        End Using
    End Sub

    <Fact>
    Public Sub SilentDeviceIsClosedAndItsEntryGoesWhenItComesBack()
        Dim main = MainWindow()
        Dim serverWindow = Server()
        Using arwell As New Device
            arwell.Hello("GONE4")
            ' After the hello the device stays silent until the server closes it. Closed is set
            ' only when Read returns 0 bytes, not on a timeout.
            Assert.Null(arwell.Receive(20000))
            Assert.True(arwell.Closed)
        End Using
        Assert.True(WaitUntil(Function() MainList().Contains("EX:GONE4")))
        OnUi(Sub() main.listConnections.SelectedIndex = main.listConnections.Items.IndexOf("EX:GONE4"))
        ' Once the entry becomes "EX:GONE4", selecting it hides the upload button.
        Assert.False(OnUi(Function() main.btUploadData.Visible))

        ' The label text ends in "<n> recycled", and the regex extracts n.
        Dim recycled = Function() CInt(Text.RegularExpressions.Regex.Match(OnUi(Function() serverWindow.lblCountClients.Text), "(\d+) recycled$").Groups(1).Value)
        Dim before = recycled()
        Using arwell As New Device
            arwell.Hello("GONE4")
            ' A new hello with the same id removes the EX entry and raises the recycled count.
            Assert.True(WaitUntil(Function() Not MainList().Contains("EX:GONE4") AndAlso recycled() > before))
            Assert.Contains("GONE4", MainList())
        End Using
    End Sub

    <Fact>
    Public Sub QueuedMessageGoesToTheFreshestConnectionOrIsDropped()
        Dim serverWindow = Server()
        Using older As New Device, newer As New Device
            older.Hello("QUEUE7")
            Thread.Sleep(1000)
            newer.Hello("QUEUE7")
            ' Both connections said hello under QUEUE7, one second apart. The message reaches only
            ' the newer one.
            OnUi(Sub() serverWindow.SendMessageToARCON("QUEUE7", "PING:", 5))
            Assert.Equal("PING:", Device.Body(newer.Receive()))
            Assert.Null(older.Receive(1000))
        End Using

        ' The message is queued for an id that has not connected. Two seconds later the device
        ' that says hello receives nothing after its OK, so the message has been dropped.
        OnUi(Sub() serverWindow.SendMessageToARCON("LATE7", "PING:", 1))
        Thread.Sleep(2000)
        Using late As New Device
            late.Hello("LATE7")
            Assert.Null(late.Receive(1500))
        End Using
    End Sub

    <Fact>
    Public Sub ServerWindowLogsClearsAndHides()
        Dim serverWindow = Server()
        OnUi(Sub()
                 serverWindow.Show()
                 serverWindow.chkLog.Checked = True
             End Sub)
        Dim log = Function() OnUi(Function() serverWindow.listLog.Items.Cast(Of String).ToArray())
        Using arwell As New Device
            arwell.Hello("LOG8")
            ' With logging on, the device's hello appears in a "-> {" line and the server's OK
            ' reply in a "<-{" line.
            Assert.True(WaitUntil(Function() log().Any(Function(l) l.Contains("-> {") AndAlso l.Contains("H:LOG8")) AndAlso
                                              log().Any(Function(l) l.Contains("<-{") AndAlso l.Contains("OK:"))))
        End Using
        OnUi(Sub() serverWindow.chkLog.Checked = False)
        ' The pause lets entries still arriving land before btClear, so the emptiness check is not
        ' raced.
        Thread.Sleep(500)
        OnUi(Sub() serverWindow.btClear.PerformClick())
        Assert.Empty(log())

        ' Control.OnClick is invoked through reflection to raise Click directly rather than
        ' through PerformClick. The window is then only hidden.
        OnUi(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(serverWindow.btClose, {EventArgs.Empty}))
        Assert.False(OnUi(Function() serverWindow.Visible))
    End Sub
End Class
