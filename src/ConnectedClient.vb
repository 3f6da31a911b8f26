' Wraps one accepted TCP connection for the server form. A background thread reads the stream,
' decodes UTF-8 text, splits it into length-framed messages and raises dataReceived for each one;
' the constructor wires that event to the parent form's messageReceived. Read failures and bad
' framing go out through the same event as text starting with "::ERROR::". ServerSendMessage
' writes text back on the same stream. Closing stops the read loop, resets the id and counter, and
' closes the socket.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class ConnectedClient

    Private mConnectionCounter As Integer = 0
    Public Event dataReceived(sender As ConnectedClient, message As String)

    Private Const BLOCKSIZE As Integer = 16000
    Private mClient As TcpClient
    Private mARCONid As String

    ' The parent server form
    Private mParentForm As FrmServer

    Private readThread As Thread

    ''' <summary>
    ''' Set only by Closing. The read loop checks it once per pass, and ServerSendMessage refuses to
    ''' send once it is set.
    ''' </summary>
    Private stopRunning As Boolean = False
    ''' <summary>
    ''' True while a send is under way, so a second call in that time returns False at once rather
    ''' than waiting.
    ''' </summary>
    Private Sending As Boolean = False

    Public Function getInfo() As TcpClient
        Return mClient
    End Function

    ' Store the client's information to keep track who is talking to who
    Public Sub New(client As TcpClient, parentForm As FrmServer)
        Try
            mParentForm = parentForm
            mClient = client

            mClient.NoDelay = True
            ' A write that blocks for more than one second throws, and ServerSendMessage turns
            ' that into a False result.
            mClient.GetStream.WriteTimeout = 1000
            ' The id and the handler are in place before the read thread can raise a first message.
            mARCONid = "NEW_" & Format(Now, FrmServer.YEARTIMEMILLI)
            AddHandler dataReceived, AddressOf mParentForm.messageReceived
            readThread = New Thread(AddressOf doRead)
            readThread.IsBackground = True
            readThread.SetApartmentState(ApartmentState.STA)
            readThread.Start()
        Catch ex As Exception

        End Try

    End Sub

    Public Property ARCONid As String
        Get
            Return mARCONid
        End Get
        Set(value As String)
            mARCONid = value
        End Set
    End Property
    Public Property ConnectionCounter As Integer
        Get
            Return mConnectionCounter
        End Get
        Set(value As Integer)
            mConnectionCounter = value
        End Set
    End Property


    Private Sub doRead()
        Dim bytes(0 To 32000) As Byte
        Dim bytesRead As Integer
        Dim recvd As Boolean = False
        Dim tmpBuffer As String = ""
        ' Keeps the bytes of a character that is split over two reads until the rest arrives.
        Dim utf8 As Decoder = Encoding.UTF8.GetDecoder()
        Dim chars(0 To 32000) As Char


        Do
            recvd = False
            If stopRunning Then
                Exit Do
            End If
            If mClient.Connected Then
                Try
                    ' A return of 0 raises nothing and leads to the 100 ms pause below.
                    bytesRead = mClient.GetStream.Read(bytes, 0, 32000)
                    If bytesRead > 0 Then
                        recvd = True
                        Dim tmpMsg = New String(chars, 0, utf8.GetChars(bytes, 0, bytesRead, chars, 0))
                        If tmpMsg.Length > 0 Then
                            tmpBuffer = tmpBuffer + tmpMsg
                        End If
                        ' Each whole message in the buffer is raised in turn.
                        Do While Len(tmpBuffer) > 0
                            ' A frame starts with "{" and has a 25-character header whose
                            ' characters 19 to 25 hold the body length. It ends one character
                            ' after the body.
                            If InStr(tmpBuffer, "{") = 1 Then
                                If Len(tmpBuffer) >= 25 Then
                                    Dim lengthText As String = Mid(tmpBuffer, 19, 7)
                                    Dim bodyLength As Double = Val(lengthText)
                                    If Not IsNumeric(lengthText) OrElse bodyLength < 0 OrElse bodyLength > 9999999 Then
                                        RaiseEvent dataReceived(Me, "::ERROR:: message length is wrong " & tmpBuffer)
                                        tmpBuffer = ""
                                    ElseIf Len(tmpBuffer) >= 25 + bodyLength + 1 Then
                                        Dim fullMsg As String = Mid(tmpBuffer, 1, CInt(25 + bodyLength + 1))
                                        tmpBuffer = Mid(tmpBuffer, CInt(25 + bodyLength + 1 + 1), CInt(Len(tmpBuffer) - 1 - 17 - 7 - bodyLength - 1))
                                        RaiseEvent dataReceived(Me, fullMsg)
                                    Else
                                        ' A frame that is not complete stays in the buffer until
                                        ' later reads bring the rest.
                                        Exit Do
                                    End If
                                Else
                                    Exit Do
                                End If
                            Else
                                ' Text that does not start with "{" cannot be framed, so the whole
                                ' buffer is reported and dropped.
                                RaiseEvent dataReceived(Me, "::ERROR:: buffer start is wrong " & tmpBuffer)
                                tmpBuffer = ""
                            End If

                        Loop
                    End If
                Catch ex As Exception
                    RaiseEvent dataReceived(Me, "::ERROR:: error in communication " & ex.Message)
                    tmpBuffer = ""
                    recvd = False
                End Try
            End If
            ' Covers empty reads, errors and a disconnected client, so the loop does not spin.
            If recvd = False Then
                Thread.Sleep(100)
            End If
        Loop
    End Sub

    Public Function ServerSendMessage(msg As String) As Boolean
        Dim result As Boolean = False
        If stopRunning Then
            Return result
        End If
        If Sending = True Then
            Return result
        End If
        Sending = True
        Try
            SyncLock mClient.GetStream
                ' A StreamWriter built on a stream writes UTF-8 without a byte-order mark by
                ' default, which matches the decoder on the read side.
                Dim msgWriter As New StreamWriter(mClient.GetStream)
                msgWriter.Write(msg)
                msgWriter.Flush()
                result = True
            End SyncLock
        Catch ex As Exception
            result = False
        End Try

        Sending = False
        Return result
    End Function

    Public Sub Closing()
        stopRunning = True
        mARCONid = "RECYCL"
        mConnectionCounter = 0
        ' Abort ends the read thread even while it is blocked inside Read, and the socket is
        ' closed after that.
        readThread.Abort()

        Try
            mClient.Close()
        Catch ex As Exception

        End Try

    End Sub
End Class
