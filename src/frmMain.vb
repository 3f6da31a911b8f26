' Runs a form that, on load, starts the server form listening on port 8001, enables its connection
' and logbook timers, then hides it. Selecting a connection whose text does not begin with "EX:"
' shows the upload button. That button clears the results and sends "SUNLIST:" to the selected
' connection. AddToResults gathers records into listResults without duplicates, and TimerNext
' forwards any pending Parameters.sendNextData with "SUNGETDATA:". SaveToFile turns the gathered
' records into a CSV file, at most once per upload because of the Writing flag.
Option Explicit On

Public Class frmMain
    ''' <summary>
    ''' Set by SaveToFile and cleared only in btUploadData_Click, so only one CSV export runs
    ''' between uploads.
    ''' </summary>
    Dim Writing As Boolean = False

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FrmServer.Show()
        FrmServer.ARCONserver_StartListen(8001)
        FrmServer.TimerConnectionsIN.Enabled = True
        FrmServer.TimerConnectionsOUT.Enabled = True
        FrmServer.TimerLogbook.Enabled = True
        FrmServer.Hide()
    End Sub

    Public Sub SaveToFile()
        Dim cntR As Integer
        Dim DoctorString As String
        Dim SkinString As String

        If Writing = True Then Exit Sub

        Writing = True
        Dim FileWriter As System.IO.StreamWriter
        ' Passing False overwrites any existing dumpData.csv in the startup folder instead of
        ' appending to it.
        FileWriter = My.Computer.FileSystem.OpenTextFileWriter(Application.StartupPath & "\dumpData.csv", False)
        FileWriter.WriteLine("cardnumber,type,doctor,skintype,last date,half or full")
        listFile.Visible = True
        listFile.Items.Clear()

        For cntR = 0 To listResults.Items.Count - 1
            Dim StrElements() As String
            ' Each result must hold at least six ";"-separated fields, because indexes 0 to 5 are
            ' read below and fewer fields raise an index error.
            StrElements = Split(listResults.Items(cntR), ";")
            Dim LastDateString As String = ""
            If StrElements(4) <> "" Then
                ' Reads the field as a fixed-width stamp, so "AAAABBCCDDEEFF" becomes "AAAA-BB-CC
                ' DD:EE:FF". An empty field leaves the date column blank.
                LastDateString = Mid$(StrElements(4), 1, 4) & "-" & Mid$(StrElements(4), 5, 2) & "-" & Mid$(StrElements(4), 7, 2) & " " & Mid$(StrElements(4), 9, 2) & ":" & Mid$(StrElements(4), 11, 2) & ":" & Mid$(StrElements(4), 13, 2)
            End If
            ' Records whose type field is ARDEA are left out of both the on-screen list and the
            ' file.
            If StrElements(1) <> "ARDEA" Then

                ' Doctor codes other than DOC1 to DOC4 keep this "no paper" label.
                DoctorString = "no paper"
                Select Case StrElements(2)
                    Case "DOC1"
                        DoctorString = "skintype 1"
                    Case "DOC2"
                        DoctorString = "skintype 2"
                    Case "DOC3"
                        DoctorString = "skintype 3"
                    Case "DOC4"
                        DoctorString = "skintype 4"
                End Select

                ' Skin codes other than SKIN1 to SKIN4 fall back to "skintype 1".
                SkinString = "skintype 1"
                Select Case StrElements(3)
                    Case "SKIN1"
                        SkinString = "skintype 1"
                    Case "SKIN2"
                        SkinString = "skintype 2"
                    Case "SKIN3"
                        SkinString = "skintype 3"
                    Case "SKIN4"
                        SkinString = "skintype 4"
                End Select
                Dim StringToFile As String
                StringToFile = StrElements(0) & "," & StrElements(1) & "," & DoctorString & "," & SkinString & "," & LastDateString & "," & StrElements(5)
                listFile.Items.Add(StringToFile)
                ' Selecting the newest row and refreshing keeps the list scrolled and visibly
                ' updating while the loop blocks the UI thread.
                listFile.SelectedIndex = listFile.Items.Count - 1
                Me.Refresh()
                FileWriter.WriteLine(StringToFile)
            End If
        Next
        lblDone.Visible = True
        FileWriter.Close()
    End Sub
    Public Sub AddToResults(Data As String)
        Dim cntR As Integer
        Dim AlreadyThere As Boolean
        AlreadyThere = False
        For cntR = 0 To listResults.Items.Count - 1
            ' Uses exact whole-string comparison, so a record differing in any character is added
            ' as new.
            If listResults.Items(cntR) = Data Then
                AlreadyThere = True
                Exit For

            End If
        Next
        If AlreadyThere = False Then
            listResults.Items.Add(Data)
            listResults.SelectedIndex = listResults.Items.Count - 1
        End If
    End Sub

    Private Sub listConnections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listConnections.SelectedIndexChanged
        If listConnections.SelectedIndex > -1 Then
            ' InStr returns 1 only when the entry starts with "EX:", so those connections never
            ' offer an upload. The TextChanged handler applies the same rule.
            If InStr(listConnections.Items(listConnections.SelectedIndex), "EX:") <> 1 Then
                btUploadData.Visible = True
            Else
                btUploadData.Visible = False
            End If
        Else
            btUploadData.Visible = False
        End If
    End Sub

    Private Sub listConnections_TextChanged(sender As Object, e As EventArgs) Handles listConnections.TextChanged
        If listConnections.SelectedIndex > -1 Then
            If InStr(listConnections.Items(listConnections.SelectedIndex), "EX:") <> 1 Then
                btUploadData.Visible = True
            Else
                btUploadData.Visible = False
            End If
        Else
            btUploadData.Visible = False
        End If
    End Sub

    Private Sub btUploadData_Click(sender As Object, e As EventArgs) Handles btUploadData.Click

        If listConnections.SelectedIndex > -1 Then
            If InStr(listConnections.Items(listConnections.SelectedIndex), "EX:") <> 1 Then
                btUploadData.Visible = False
                listFile.Visible = False
                ' Re-arms SaveToFile so the results of this new request can be exported.
                Writing = False
                lblDone.Visible = False
                listResults.Items.Clear()
                listResults.Visible = True
                Me.Refresh()
                Beep()
                FrmServer.SendMessageToARCON(listConnections.Items(listConnections.SelectedIndex), "SUNLIST:", 1000)
                ' Clearing the selection means another upload needs a fresh choice of connection.
                listConnections.SelectedIndex = -1
            End If
        End If


    End Sub

    Private Sub TimerNext_Tick(sender As Object, e As EventArgs) Handles TimerNext.Tick
        ' An empty string means nothing is pending. The value is cleared after sending so each
        ' request goes out only once.
        If Parameters.sendNextData <> "" Then
            FrmServer.SendMessageToARCON(Parameters.sendNextData, "SUNGETDATA:", 1000)
            Parameters.sendNextData = ""
        End If
    End Sub
End Class
