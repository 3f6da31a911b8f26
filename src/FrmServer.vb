Imports System.Net.Sockets
Imports System.Threading
''' <summary>
''' Hosts the TCP server form. The listen worker thread adds to clients only through Invoke and
''' hands log text to LogBook under SyncLock. Everything else, including both message queues and the
''' ConnectedClient counters, is read and changed by the UI-thread timers.
''' </summary>
Public Class FrmServer

    ''' <summary>
    ''' Set when a lowercase "p" poll arrives and cleared by an uppercase "P". TimerConnectionsIN
    ''' shows lblNewPolling whenever it is set, and nothing in this form hides the label again.
    ''' </summary>
    Dim NewPolling As Boolean = False
    ''' <summary>
    ''' Counts client entries that RemoveAllRecycledClient has taken out of clients; it is shown in
    ''' lblCountClients.
    ''' </summary>
    Private recycled As Integer = 0
    Private Const VERSION As String = "20140915.1011"
    ''' <summary>
    ''' This fixed-width, most-significant-first format yields 17-character strings whose ordinary
    ''' string order matches time order. TimerConnectionsOUT relies on that to compare MaxResendTime
    ''' against the current time, and frames carry exactly these 17 characters.
    ''' </summary>
    Friend Const YEARTIMEMILLI As String = "yyyyMMddHHmmssfff"
    Private Const YEARTIMEMILLISPLIT As String = "yyyyMMddHHmmss/fff"
    Private Const YEARTIME As String = "yyyyMMddHHmmss"
    ''' <summary>
    ''' Set once the form has closed; it stops AddToLog2 from queuing entries and stops the listen
    ''' loop from accepting.
    ''' </summary>
    Private ConnectionIsClosed As Boolean = False
    Private NewConnections As New List(Of Integer)
    Private NewRemoved As Integer = 0
    Private Const BLOCKSIZE As Integer = 16000
    Private Initialized As Boolean = False
    Private AnswerNumberCounter As Long = 0
    ''' <summary>
    ''' Raised by AddToLog2 whenever an entry contains "::ERROR::"; TimerLogbook_Tick only clears
    ''' it.
    ''' </summary>
    Private LogbookRed As Boolean = False
    ''' <summary>
    ''' Sequence number printed as five digits in each log entry. It runs from 0 to 50000: after
    ''' 50000 is used, the increment gives 50001, which resets it to 0.
    ''' </summary>
    Private logNumber As Integer = 0
    Private LogFilename As String
    Private LogAppend As Boolean = False
    Dim LogToFileMem As New List(Of String)
    ''' <summary>
    ''' One queued outgoing message. MaxResendTime holds a YEARTIMEMILLI string, and the message is
    ''' dropped once the current time passes it.
    ''' </summary>
    Class MessagesClass
        Public ARCONid As String
        Public message As String
        Public MaxResendTime As String
    End Class
    Class ModuleInfoClass
        Public PC As String
        Public Workdrive As String
    End Class
    Class BufferClass
        Public Name As String
        Public Msg As String
        Public Poll As Integer
    End Class

    Private listener As TcpListener
    Private listenThread As Thread
    ''' <summary>
    ''' Every accepted connection stays in this list until RemoveAllRecycledClient removes it,
    ''' including entries renamed "RECYCL", "RECYCL:" or "EX:".
    ''' </summary>
    Dim clients As New List(Of ConnectedClient)

    Dim Polling As New List(Of Integer)
    ''' <summary>
    ''' Cross-thread queue of formatted log lines. Adds and removals are both done under SyncLock on
    ''' the list itself.
    ''' </summary>
    Dim LogBook As New List(Of String)
    Dim LogBookOutgoingMessages As New List(Of String)
    Dim LogBookIncomming As New List(Of String)
    Dim stopWorking As Boolean = False
    ''' <summary>
    ''' Filled by SendMessageToARCON; TimerConnectionsOUT expires entries and sends the rest.
    ''' </summary>
    Dim MessagesList_ToArcon As New List(Of MessagesClass)
    ''' <summary>
    ''' Holds "id,command,parameters" strings built by messageReceived and consumed in order by
    ''' TimerConnectionsIN.
    ''' </summary>
    Dim MessagesList_ToModule As New List(Of String)

    ''' <summary>
    ''' Binds to every local interface. Any failure to start, such as the port already being taken,
    ''' returns False instead of throwing. On success the background worker takes over and waits for
    ''' connections.
    ''' </summary>
    Function ARCONserver_StartListen(port As Integer) As Boolean
        Try
            listener = New TcpListener(System.Net.IPAddress.Any, port)
            lblPort.Text = port
            listener.Start()
            BackgroundWorker_Listen.RunWorkerAsync()
            ARCONserver_StartListen = True
        Catch ex As Exception
            ARCONserver_StartListen = False
        End Try
    End Function

    ''' <summary>
    ''' Lines are queued only while chkLog is checked and the form is still open. They reach listLog
    ''' later through TimerLogbook_Tick. With logNumber at 42 the entry is the split timestamp, a
    ''' space, "00042", a space, and the text.
    ''' </summary>
    Sub AddToLog2(StrToLog As String, ARCONid As String)
        If chkLog.Checked Then
            If InStr(StrToLog, "::ERROR::", CompareMethod.Binary) > 0 Then
                LogbookRed = True
            End If
            If ConnectionIsClosed = False Then
                Dim StrLogElement As String = Format(Now, YEARTIMEMILLISPLIT) & " " & Format(logNumber, "00000") & " " & StrToLog
                logNumber = logNumber + 1
                If logNumber > 50000 Then
                    logNumber = 0
                End If
                SyncLock LogBook
                    LogBook.Add(StrLogElement)
                End SyncLock
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips RbLog on every tick as a visible heartbeat, then moves queued entries to listLog
    ''' oldest first. An exception ends the drain for this tick silently. Because removal follows
    ''' display, the entry that failed is still at the front and is tried again on the next tick.
    ''' </summary>
    Private Sub TimerLogbook_Tick(sender As Object, e As EventArgs) Handles TimerLogbook.Tick
        Try
            RbLog.Checked = Not RbLog.Checked
            If LogbookRed Then
                LogbookRed = False
            End If
            While True
                If LogBook.Count > 0 Then
                    If LogBook(0) IsNot Nothing Then
                        AddToLog(LogBook(0))
                    End If
                    ' Other threads add to the log while this one removes from it.
                    SyncLock LogBook
                        LogBook.RemoveAt(0)
                    End SyncLock
                Else
                    Exit While
                End If
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Must run on the UI thread because it touches listLog directly. The list keeps at most 500
    ''' lines by dropping the oldest, and the last line is selected so the view follows new output.
    ''' </summary>
    Sub AddToLog(strToLog As String)
        listLog.Items.Add(Format(Now, "HH:mm:ss:fff") & " " & strToLog)
        If listLog.Items.Count > 500 Then
            listLog.Items.RemoveAt(0)
        End If
        Try
            listLog.SelectedIndex = listLog.Items.Count - 1
        Catch ex As Exception

        End Try

    End Sub
    
    ''' <summary>
    ''' The flag is set first so that logging and accepting stop. Stopping the listener makes a
    ''' blocked AcceptTcpClient throw, which the worker catches. CancelAsync then ends the worker
    ''' loop at its next check.
    ''' </summary>
    Private Sub FrmServer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ConnectionIsClosed = True
        listener.Stop()
        BackgroundWorker_Listen.CancelAsync()
    End Sub

    ''' <summary>
    ''' Creates every folder along a backslash-separated path except the last element, which is
    ''' treated as a file name. For "C:\a\b\f.txt" the parts are C:, a, b, f.txt, so C:\a and C:\a\b
    ''' are created. A trailing backslash makes the last part empty, so the whole folder path gets
    ''' created. Each failure is ignored and the loop moves on to the next level.
    ''' </summary>
    Sub Makedir(ByVal DirToMake As String)
        Dim ElemDir() As String
        Dim CurrentPath As String = ""
        Dim a As Integer
        ElemDir = Split(DirToMake, Chr(92))
        CurrentPath = ElemDir(0)
        For a = 1 To ElemDir.Length - 2
            CurrentPath = CurrentPath & Chr(92) & ElemDir(a)
            Try
                If System.IO.Directory.Exists(CurrentPath) = False Then
                    System.IO.Directory.CreateDirectory(CurrentPath)
                End If
            Catch ex As Exception

            End Try
        Next a
    End Sub

    ''' <summary>
    ''' The window title carries VERSION. The log file name gets a per-start timestamp, and
    ''' LogAppend starts False.
    ''' </summary>
    Private Sub FrmServer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Parameters.HelloList.Clear()
        Catch ex As Exception

        End Try

        Me.Text = "SERVER " & VERSION

        Initialized = True
        LogFilename = "LOG_SERVER_" & Format(Now, YEARTIME) & ".err"
        LogAppend = False
    End Sub

    ''' <summary>
    ''' Works in two phases. First, every client whose id begins with "RECYCL" or "DOUBLE" is closed
    ''' and renamed "EX:" plus the id from its eighth character on. Second, "EX:" entries are
    ''' removed from the list.
    ''' </summary>
    Sub RemoveAllRecycledClient()
        Try
            Dim RemoveDone As Boolean = False
            For Each c As ConnectedClient In clients
                ' Mid from position 8 drops the seven characters "RECYCL:". For example,
                ' "RECYCL:ABC" becomes "EX:ABC", while a bare "RECYCL" becomes just "EX:". Only
                ' ARCONid changes here, so the For Each is not disturbed.
                If InStr(c.ARCONid, "RECYCL", CompareMethod.Binary) = 1 Or InStr(c.ARCONid, "DOUBLE", CompareMethod.Binary) = 1 Then
                    Try
                        Dim OldARCONid As String = Mid(c.ARCONid, 8)
                        c.Closing()
                        c.ARCONid = "EX:" & OldARCONid
                    Catch ex As Exception

                    End Try

                End If
            Next

            ' Removing from clients invalidates the running For Each enumerators. So each pass
            ' removes at most one entry, leaves both loops before the next MoveNext, and starts a
            ' fresh scan until a pass removes nothing.
            While True
                RemoveDone = False
                For Each c As ConnectedClient In clients
                    If InStr(c.ARCONid, "EX:", CompareMethod.Binary) = 1 Then
                        Try
                            For Each c2 As ConnectedClient In clients
                                ' An "EX:" entry is removed only when another client currently
                                ' holds the same id without the prefix. For example, "EX:ABC" goes
                                ' once a client "ABC" exists. Otherwise the entry stays in clients
                                ' with its counter frozen.
                                If c.ARCONid = "EX:" & c2.ARCONid Then
                                    Dim StrARCON As String = c.ARCONid
                                    clients.Remove(c)
                                    AddToLog2("Remove client", StrARCON)
                                    RemoveDone = True
                                    recycled = recycled + 1
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception

                        End Try

                    End If
                    If RemoveDone Then
                        Exit For
                    End If
                Next
                If RemoveDone = False Then
                    Exit While
                End If
            End While
        Catch ex As Exception

        End Try
    End Sub
    Private Function ShowMaxLen(StrIn As String) As String
        If StrIn.Length > 200 Then
            ShowMaxLen = Mid(StrIn, 1, 200) & "..."
        Else
            ShowMaxLen = StrIn
        End If
    End Function
    ''' <summary>
    ''' Left-pads with zeros to seven characters, so "42" becomes "0000042". Longer input is
    ''' returned unchanged.
    ''' </summary>
    Private Function makeLength7(L As String) As String
        While Len(L) < 7
            L = "0" & L
        End While
        makeLength7 = L
    End Function
    ''' <summary>
    ''' Builds one frame: "{", a 17-character YEARTIMEMILLI timestamp, the payload length as 7
    ''' digits, the payload, and "}". A frame is therefore always 26 characters longer than its
    ''' payload. For example, "OK:" becomes "{" + timestamp + "0000003OK:}". Len counts characters,
    ''' not bytes.
    ''' </summary>
    Private Function MakeMessage(message As String) As String
        Dim strMessage As String = "{"
        strMessage = strMessage & Format(Now, YEARTIMEMILLI)
        Dim LenMessage As String = LTrim(Str(Len(message)))
        strMessage = strMessage & makeLength7(LenMessage)
        strMessage = strMessage & message & "}"
        MakeMessage = strMessage
    End Function

    ''' <summary>
    ''' Parses one or more frames laid end to end in msg, using the layout MakeMessage produces. It
    ''' answers each frame through the sender. Error texts produced upstream are not parsed: the
    ''' "buffer start is wrong" error is dropped unlogged, and other "::ERROR::" messages are only
    ''' logged.
    ''' </summary>
    Friend Sub messageReceived(sender As ConnectedClient, msg As String)
        If InStr(msg, "::ERROR:: buffer start is wrong", CompareMethod.Binary) = 1 Then
            Exit Sub
        End If
        If InStr(msg, "::ERROR::", CompareMethod.Binary) = 1 Then
            AddToLog2("(" & sender.ARCONid & ")" & msg, sender.ARCONid)
            Exit Sub
        End If
        Try
            Dim strToAnalyse As String = msg
            AddToLog2("-> " & strToAnalyse, sender.ARCONid)
            While True
                If Len(strToAnalyse) > 0 Then
                    ' Characters 2 to 18 are the sender's timestamp. Characters 19 to 25 are the
                    ' payload length, and Val gives 0 for a non-numeric field, which ends parsing.
                    Dim StrDate As String = Mid(strToAnalyse, 2, 17)
                    Dim LenMessage As Integer = Val(Mid(strToAnalyse, 19, 7))
                    If LenMessage > 0 Then
                        Dim StrToAnalyse2 As String = Mid(strToAnalyse, 26, LenMessage)
                        ' The next frame starts at LenMessage + 27, just past the closing brace at
                        ' 26 + LenMessage. For example, a 4-character payload makes a 30-character
                        ' frame, so the rest starts at 31. If the buffer is shorter than the
                        ' declared length, the count goes negative, Mid throws, and the Catch logs
                        ' it.
                        strToAnalyse = Mid(strToAnalyse, 1 + 17 + 7 + LenMessage + 1 + 1, Len(strToAnalyse) - 1 - 17 - 7 - LenMessage - 1)
                        AddToLog2("Rest buffer = " & strToAnalyse, sender.ARCONid)
                        Dim SepPos As Integer = InStr(StrToAnalyse2, ":", CompareMethod.Binary)
                        ' A colon at position 1 (empty command) or no colon at all is logged as an
                        ' error, and parsing continues with the next frame.
                        If SepPos > 1 Then
                            Dim Command As String = Mid(StrToAnalyse2, 1, SepPos - 1)
                            Dim Parameters As String = Mid(StrToAnalyse2, SepPos + 1, Len(StrToAnalyse2) - SepPos)
                            Dim Params() As String = Split(Parameters, ",")
                            ' Any well-formed command resets the idle counter that
                            ' TimerConnectionsIN raises every tick, so this sender is neither
                            ' marked RECYCL nor ranked behind idler duplicates when
                            ' TimerConnectionsOUT picks a connection.
                            sender.ConnectionCounter = 0
                            Dim StrResponse As String = ""
                            Dim OkResponse As Boolean = True
                            Select Case Command

                                Case "H"
                                    ' The hello sets the connection's id to the text before the
                                    ' first comma of the parameters. The full parameter string is
                                    ' kept in HelloList, which FrmServer_Load empties.
                                    sender.ARCONid = Params(0)
                                    HelloList.Add(Parameters)

                                Case "P", "p"
                                    If Command = "p" Then
                                        NewPolling = True
                                    Else
                                        NewPolling = False
                                    End If
                                    ' Only a placeholder id beginning with "NEW_" is replaced by
                                    ' the poll's first parameter; a named connection keeps its id.
                                    If InStr(sender.ARCONid, "NEW_", CompareMethod.Binary) = 1 Then
                                        sender.ARCONid = Params(0)
                                    End If
                                    AddToLog2(sender.ARCONid & " receive POLL " & Parameters, sender.ARCONid)
                                    ' Appending ";" makes the split produce at least one element
                                    ' even when the parameters are empty. The value after "SKIN="
                                    ' is only logged.
                                    Dim ParamStr() As String = Split(Parameters & ";", ";")
                                    Dim a As Integer
                                    Dim StrSkin As String = ""
                                    If ParamStr.Count > 0 Then
                                        For a = 0 To ParamStr.Count - 1
                                            If InStr(ParamStr(a), "SKIN=", CompareMethod.Binary) = 1 Then
                                                StrSkin = Mid(ParamStr(a), 6, Len(ParamStr(a)) - 5)
                                                AddToLog2(sender.ARCONid & " skindata=" & StrSkin, sender.ARCONid)
                                            End If
                                        Next a
                                    End If

                                Case "SUN", "IORES"
                                    ' TimerConnectionsIN acts only on records that split into
                                    ' exactly four comma fields, so the parameters must contain
                                    ' exactly one comma. For example, "LISTOK,3" becomes
                                    ' "id,SUN,LISTOK,3".
                                    MessagesList_ToModule.Add(sender.ARCONid & "," & Command & "," & Parameters)
                                    AddToLog2("COMMAND RECOGNISED : <" & Command & ">", sender.ARCONid)
                                ' An incoming OK gets no acknowledgement; the Else branch below
                                ' passes the still-empty StrResponse.
                                Case "OK"
                                    OkResponse = False
                                Case Else
                                    OkResponse = False
                                    StrResponse = MakeMessage("NOK:")
                                    AddToLog2("COMMAND NOT RECOGNISED : <" & Command & ">", sender.ARCONid)
                            End Select
                            ' The acknowledgement is its own frame carrying "OK:" and the
                            ' 17-character timestamp taken from the received frame.
                            If OkResponse Then
                                AddToLog2("<-" & MakeMessage("OK:" & StrDate) & StrResponse, sender.ARCONid)
                                sender.ServerSendMessage(MakeMessage("OK:" & StrDate) & StrResponse)
                            Else
                                AddToLog2("<-" & StrResponse, sender.ARCONid)
                                sender.ServerSendMessage(StrResponse)
                            End If
                        Else
                            AddToLog2("::ERROR:: no separator found", sender.ARCONid)
                        End If
                    Else
                        Exit While
                    End If
                Else
                    Exit While
                End If
            End While
        Catch ex As Exception
            AddToLog2("::ERROR::" & ex.ToString, sender.ARCONid)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. AcceptTcpClient blocks until a peer connects, and each connection
    ''' is wrapped in a ConnectedClient bound to this form. Any exception, including the one caused
    ''' by listener.Stop at close, is logged and the loop goes on until cancellation.
    ''' </summary>
    Private Sub BackgroundWorker_Listen_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker_Listen.DoWork
        Dim Debut As String = ""
        Dim Fin As String = ""
        While Not BackgroundWorker_Listen.CancellationPending
            Debut = Format(Now, YEARTIMEMILLI)
            If ConnectionIsClosed = False Then
                Try
                    Dim c As TcpClient = listener.AcceptTcpClient()
                    AddToLog2("LISTENER Incomming client accept", "")
                    Dim newClient = New ConnectedClient(c, Me)
                    AddToLog2("LISTENER Incomming connect", "")
                    AddToLog2("LISTENER Incomming receive mode", "")
                    ' The list is added to on the UI thread, where the timers go through it.
                    Me.Invoke(Sub() clients.Add(newClient))
                    AddToLog2("LISTENER Incomming new", "")
                Catch ex As Exception
                    AddToLog2("::ERROR:: connection " & ex.ToString, "")
                End Try
            End If
            Fin = Format(Now, YEARTIMEMILLI)
            AddToLog2("Loop Listen " & Debut & " " & Fin, "")
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' First drops expired messages, then tries to deliver the rest in queue order. Each message
    ''' goes to the matching client with the lowest ConnectionCounter, meaning the one heard from
    ''' most recently.
    ''' </summary>
    Private Sub TimerConnectionsOUT_Tick(sender As Object, e As EventArgs) Handles TimerConnectionsOUT.Tick
        RbUI.Checked = Not RbUI.Checked
        Try
            Dim index As Integer = 0
            Dim MessagesAlreadySearched As String = ""
            Dim MessageLoop As Integer = 0
            Dim RemovedSomething As Boolean = False
            While True
                RemovedSomething = False
                ' RemoveAt shifts later entries down, so after each removal the scan restarts from
                ' 0 until a full pass finds nothing expired.
                For a As Integer = 0 To MessagesList_ToArcon.Count - 1
                    If MessagesList_ToArcon(a).MaxResendTime < Format(Now, YEARTIMEMILLI) Then
                        AddToLog2("remove after timeout" & MessagesList_ToArcon(a).message, MessagesList_ToArcon(a).ARCONid)
                        MessagesList_ToArcon.RemoveAt(a)
                        RemovedSomething = True
                        Exit For
                    End If
                Next a
                If RemovedSomething = False Then
                    Exit While
                End If
            End While
            While True
                MessageLoop = MessageLoop + 1
                ' Caps delivery attempts at 999 per tick so one tick cannot loop without end.
                If MessageLoop > 999 Then
                    AddToLog2("max loops", "")
                    Exit While
                End If
                If MessagesList_ToArcon.Count = 0 Then
                    Exit While
                End If
                Dim IndexFound As Integer = -1
                ' 1000 acts as a ceiling: a client whose counter has reached 1000 is never chosen.
                Dim ConnectionCounterFound As Integer = 1000
                ' MessagesAlreadySearched collects "#id" for ids that had no connected client, so
                ' later messages for the same id skip the scan. For example, "#A#B" plus "#" is
                ' "#A#B#", which contains "#B#".
                If InStr(1, MessagesAlreadySearched & "#", "#" & MessagesList_ToArcon(index).ARCONid & "#", CompareMethod.Binary) = 0 Then
                    For i As Integer = 0 To clients.Count - 1
                        AddToLog2(">>>compare " & index & " " & MessagesList_ToArcon(index).ARCONid & " with " & clients(i).ARCONid, MessagesList_ToArcon(index).ARCONid)
                        If clients(i).ARCONid = MessagesList_ToArcon(index).ARCONid Then
                            Try
                                If clients(i).ConnectionCounter < ConnectionCounterFound Then
                                    ConnectionCounterFound = clients(i).ConnectionCounter
                                    IndexFound = i
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next i
                End If
                If IndexFound > -1 Then
                    Try
                        AddToLog2("FOUND on line " & IndexFound & " looking for " & MessagesList_ToArcon(index).ARCONid & " mess=" & MessagesList_ToArcon(index).message, MessagesList_ToArcon(0).ARCONid)
                        Dim StrMessage As String = MakeMessage(MessagesList_ToArcon(index).message)
                        ' A successful send removes the message and keeps index in place, so the
                        ' next message slides into that slot. A failed send ends delivery for this
                        ' tick, and the message stays queued until it expires.
                        If clients(IndexFound).ServerSendMessage(StrMessage) Then
                            AddToLog2("<--" & StrMessage, clients(IndexFound).ARCONid)
                            MessagesList_ToArcon.RemoveAt(index)
                        Else
                            AddToLog2("exit do", clients(IndexFound).ARCONid)
                            Exit While
                        End If
                    Catch ex As Exception
                        ' When sending throws, that message is skipped. The loop continues only if
                        ' index is still below the last position.
                        index = index + 1
                        If index < MessagesList_ToArcon.Count() - 1 Then
                            Exit Try
                        Else
                            Exit While
                        End If
                    End Try
                Else
                    ' When there is no client for this id, its id is recorded and index moves on.
                    ' At the last message the tick ends.
                    If index < MessagesList_ToArcon.Count - 1 Then
                        MessagesAlreadySearched = MessagesAlreadySearched & "#" & MessagesList_ToArcon(index).ARCONid
                        index = index + 1
                        AddToLog2("NOT FOUND" & MessagesList_ToArcon(index).ARCONid, MessagesList_ToArcon(index).ARCONid)
                    Else
                        AddToLog2("leave loop", "")
                        Exit While
                    End If
                End If
            End While
        Catch ex As Exception
            AddToLog2("::error:: " & ex.Message, "ALL")
        End Try
    End Sub

    ''' <summary>
    ''' Returns all ids in list order, separated by commas, including renamed "RECYCL" and "EX:"
    ''' entries. It returns an empty string when no client is connected.
    ''' </summary>
    Public Function ARCONidsOnline() As String
        Dim i As Integer
        Dim Strreturn As String = ""
        For i = 0 To clients.Count - 1
            Strreturn = Strreturn + clients(i).ARCONid
            If i < clients.Count - 1 Then
                Strreturn = Strreturn + ","
            End If
        Next i
        ARCONidsOnline = Strreturn
    End Function

    ''' <summary>
    ''' Only queues the message and always returns True; TimerConnectionsOUT delivers it later. With
    ''' MaxResendInSecondes at 0 the expiry equals the queueing time. The next tick finds it already
    ''' past and removes it before any delivery attempt.
    ''' </summary>
    Public Function SendMessageToARCON(ARCONid As String, msg As String, MaxResendInSecondes As Integer) As Boolean
        Dim QueuedMessage As New MessagesClass
        QueuedMessage.ARCONid = ARCONid
        QueuedMessage.message = msg
        QueuedMessage.MaxResendTime = Format(DateAdd(DateInterval.Second, MaxResendInSecondes, Now), YEARTIMEMILLI)
        MessagesList_ToArcon.Add(QueuedMessage)
        SendMessageToARCON = True
    End Function

    ''' <summary>
    ''' Hiding rather than closing keeps FormClosed from running, so the listener and timers keep
    ''' working.
    ''' </summary>
    Private Sub btClose_Click(sender As Object, e As EventArgs) Handles btClose.Click
        Me.Visible = False
    End Sub


    ''' <summary>
    ''' On each tick this updates the connection count and display. It ages every live client, hands
    ''' queued module records to frmMain, and finally removes recycled clients.
    ''' </summary>
    Private Sub TimerConnectionsIN_Tick(sender As Object, e As EventArgs) Handles TimerConnectionsIN.Tick
        If NewPolling Then
            lblNewPolling.Visible = True
        End If

        Dim loops As Integer = 0
        Try
            Dim i As Integer
            Dim removedone As Boolean = False
            Dim ConnectionCount As Integer = 0
            If clients.Count > 0 Then
                For i = 0 To clients.Count - 1
                    ' Clients already renamed "EX:" are not counted as connections.
                    If InStr(clients(i).ARCONid, "EX:", CompareMethod.Binary) = 0 Then
                        ConnectionCount = ConnectionCount + 1
                    End If
                Next
            End If
            If ConnectionCount = 1 Then
                lblCountClients.Text = ConnectionCount & " connection " & recycled & " recycled"
            Else
                lblCountClients.Text = ConnectionCount & " connections " & recycled & " recycled"
            End If
            For i = 0 To clients.Count - 1
                ' At most one blank row is added per iteration, which is enough because the check
                ' repeats for each index. It keeps listConnections and frmMain.listConnections at
                ' least as long as clients before row i is written.
                If listConnections.Items.Count < clients.Count Then
                    listConnections.Items.Add("")
                    frmMain.listConnections.Items.Add("")
                End If
                ' "EX:" clients stop ageing, so they cannot be marked again.
                If InStr(clients(i).ARCONid, "EX:", CompareMethod.Binary) <> 1 Then
                    clients(i).ConnectionCounter = clients(i).ConnectionCounter + 1
                End If
                ' The equality tests fire once as the counter passes each value. At 44 ticks
                ' without a command, a connection still named "NEW_..." becomes "RECYCL".
                ' RemoveAllRecycledClient at the end of this same tick closes it and renames it
                ' "EX:", so it never reaches 66.
                If clients(i).ConnectionCounter = 44 Then
                    If InStr(clients(i).ARCONid, "NEW_", CompareMethod.Binary) = 1 Then
                        clients(i).ARCONid = "RECYCL"
                    End If
                End If
                ' At 66 ticks without a command, any other id gets the "RECYCL:" prefix and is
                ' closed at the end of this tick.
                If clients(i).ConnectionCounter = 66 Then
                    clients(i).ARCONid = "RECYCL:" & clients(i).ARCONid
                End If
                listConnections.Items(i) = "(" & Format(clients(i).ConnectionCounter, "00") & ") " & clients(i).ARCONid
                frmMain.listConnections.Items(i) = clients(i).ARCONid
            Next i
            ' Trims rows left over from clients that have been removed, keeping both lists the
            ' same length as clients.
            While clients.Count < listConnections.Items.Count
                Dim i2 As Integer = listConnections.Items.Count - 1
                listConnections.Items.RemoveAt(i2)
                frmMain.listConnections.Items.RemoveAt(i2)
            End While

            While True
                loops = loops + 1
                If loops > 999 Then
                    loops = 0
                End If

                If MessagesList_ToModule.Count = 0 Then
                    Exit While
                End If
                Try

                    Try
                        Dim ArrayOfElements() As String
                        ArrayOfElements = MessagesList_ToModule.Item(0).Split(",")
                        ' Records that do not split into exactly four fields are dropped without
                        ' action, and IORES records are consumed without effect.
                        If ArrayOfElements.Count = 4 Then
                            Select Case ArrayOfElements(1)
                                Case "IORES"

                                Case "SUN"
                                    Select Case ArrayOfElements(2)
                                        Case "__end"
                                            frmMain.SaveToFile()
                                        Case "LISTOK"
                                            ' For a SUN record, "__end" makes frmMain save,
                                            ' "LISTOK" only stores the sender id in sendNextData,
                                            ' and any other value goes to frmMain results before
                                            ' the id is stored.
                                            sendNextData = ArrayOfElements(0)
                                        Case Else
                                            frmMain.AddToResults(ArrayOfElements(2))
                                            sendNextData = ArrayOfElements(0)
                                    End Select
                            End Select
                        End If
                    Catch ex As Exception

                    End Try
                    Try
                        ' The record is removed even if handling it threw, so one bad record
                        ' cannot block the rest of the queue.
                        MessagesList_ToModule.RemoveAt(0)
                    Catch ex As Exception

                    End Try

                Catch ex As Exception
                    Exit While
                End Try

            End While
        Catch ex As Exception
            AddToLog2("::error:: " & ex.Message, "ALL")
        End Try
        ' Running this after the counters are updated means clients marked at 44 or 66 are closed
        ' in the same tick.
        RemoveAllRecycledClient()
    End Sub

    Private Sub FrmServer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.TopMost = True

    End Sub

    ''' <summary>
    ''' Clears only the visible list. Entries still waiting in LogBook appear on the next
    ''' TimerLogbook tick.
    ''' </summary>
    Private Sub btClear_Click(sender As Object, e As EventArgs) Handles btClear.Click
        listLog.Items.Clear()
    End Sub

    Private Sub lblCountClients_Click(sender As Object, e As EventArgs) Handles lblCountClients.Click

    End Sub
End Class
