' Stand-in for the device (an "Arwell"), which this machine does not have; it is not the device's
' own software. It connects to the server, says hello, polls every 2 s and answers an upload from
' a records file, one record a line: cardnumber;type;doctor;skin;yyyyMMddHHmmss;half|full.
' Usage: ArwellDevice <id> <records file> [host] [port]
Module Program
    Private stream As NetworkStream
    Private ReadOnly sendLock As New Object

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: ArwellDevice <id> <records file> [host] [port]")
            Environment.Exit(2)
        End If
        Dim id = args(0)
        Dim records = File.ReadAllLines(args(1)).Where(Function(line) line.Trim() <> "").ToList()
        Dim client As New TcpClient(If(args.Length > 2, args(2), "127.0.0.1"), If(args.Length > 3, CInt(args(3)), 8001))
        client.NoDelay = True
        stream = client.GetStream()
        Send("H:" & id & ",stand-in")
        Dim poller As New Thread(Sub()
                                     Do
                                         Thread.Sleep(2000)
                                         Send("P:" & id & ",stand-in;SKIN=1")
                                     Loop
                                 End Sub)
        poller.IsBackground = True
        poller.Start()

        Dim nextRecord = 0
        Dim buffer = ""
        Dim bytes(32000) As Byte
        Do
            Dim count = stream.Read(bytes, 0, bytes.Length)
            If count = 0 Then Exit Do
            buffer &= Encoding.UTF8.GetString(bytes, 0, count)
            ' A whole message is "{", 17 digits of time, 7 of body length, the body and "}".
            While buffer.Length >= 25 AndAlso buffer.Length >= 26 + CInt(buffer.Substring(18, 7))
                Dim body = buffer.Substring(25, CInt(buffer.Substring(18, 7)))
                buffer = buffer.Substring(26 + body.Length)
                Console.WriteLine("<- " & body)
                Select Case body
                    Case "SUNLIST:"
                        nextRecord = 0
                        Send("SUN:LISTOK," & records.Count)
                    Case "SUNGETDATA:"
                        If nextRecord < records.Count Then
                            Send("SUN:" & records(nextRecord) & ",0")
                            nextRecord += 1
                        Else
                            Send("SUN:__end,0")
                        End If
                End Select
            End While
        Loop
        Console.WriteLine("server closed the connection")
    End Sub

    Private Sub Send(body As String)
        Dim bytes = Encoding.UTF8.GetBytes("{" & Now.ToString("yyyyMMddHHmmssfff") & body.Length.ToString("0000000") & body & "}")
        SyncLock sendLock
            stream.Write(bytes, 0, bytes.Length)
            Console.WriteLine("-> " & body)
        End SyncLock
    End Sub
End Module
