''' <summary>
''' Tests the upload path end to end, along with the export and password helpers it relies on. One
''' test plays the device over TCP. Selecting its entry and clicking btUploadData makes the program
''' send SUNLIST:, then SUNGETDATA: once per record until the device answers "__end", after which
''' dumpData.csv is checked. Another test fills a fresh frmMain through AddToResults and calls
''' SaveToFile directly, to pin down how codes and dates are mapped. The last test checks that
''' Encryption and Decryption reverse each other for ARDEA.
''' </summary>
Public Class UploadTests

    ''' <summary>
    ''' The export is read from beside the test binaries, so each test deletes it first or
    ''' afterwards to avoid reading another test's output.
    ''' </summary>
    Private Shared ReadOnly DumpFile As String = Path.Combine(Application.StartupPath, "dumpData.csv")
    Private Const Header As String = "cardnumber,type,doctor,skintype,last date,half or full"

    <Fact>
    Public Sub UploadWritesTheDeviceRecordsToDumpData()
        Dim main = MainWindow()
        File.Delete(DumpFile)
        Using arwell As New Device
            arwell.Hello("UPLOAD5")
            Assert.True(WaitUntil(Function() MainList().Contains("UPLOAD5")))
            OnUi(Sub()
                     main.listConnections.SelectedIndex = main.listConnections.Items.IndexOf("UPLOAD5")
                     main.btUploadData.PerformClick()
                 End Sub)
            Assert.Equal("SUNLIST:", arwell.Request())
            arwell.Send("SUN:LISTOK,3")
            ' The second record repeats the first, and the ARDEA record has an empty date field.
            For Each record In {"111;USER;DOC2;SKIN3;20240131235959;half", "111;USER;DOC2;SKIN3;20240131235959;half", "222;ARDEA;DOC1;SKIN1;;full"}
                Assert.Equal("SUNGETDATA:", arwell.Request())
                arwell.Send("SUN:" & record & ",0")
            Next
            Assert.Equal("SUNGETDATA:", arwell.Request())
            arwell.Send("SUN:__end,0")
            Assert.True(WaitUntil(Function() OnUi(Function() main.lblDone.Visible)))
        End Using
        ' Of the three records, only one row is written: the duplicate collapses and the ARDEA
        ' record is absent. DOC2 becomes "skintype 2", SKIN3 becomes "skintype 3", and
        ' 20240131235959 becomes 2024-01-31 23:59:59, with the semicolons turned into commas.
        Assert.Equal({Header, "111,USER,skintype 2,skintype 3,2024-01-31 23:59:59,half"}, File.ReadAllLines(DumpFile))
        ' listResults still holds two items, so the file has fewer rows than the list.
        Assert.Equal(2, OnUi(Function() main.listResults.Items.Count))
        File.Delete(DumpFile)
    End Sub

    <Fact>
    Public Sub ExportMapsCodesAndDatesAndWritesOncePerRequest()
        Dim lines = OnUi(Function()
                             Using form As New Dallevio.frmMain
                                 For Each record In {"1;USER;DOC1;SKIN1;20200102030405;full", "2;USER;DOC3;SKIN2;;half",
                                                     "3;USER;DOC4;SKIN4;20991231000000;full", "4;USER;DOC7;SKIN9;;half", "5;ARDEA;DOC2;SKIN3;;full"}
                                     form.AddToResults(record)
                                 Next
                                 form.SaveToFile()
                                 Dim written = File.ReadAllLines(DumpFile)
                                 File.Delete(DumpFile)
                                 ' A second SaveToFile with no new results must not recreate the
                                 ' file.
                                 form.SaveToFile()
                                 Assert.False(File.Exists(DumpFile))
                                 Return written
                             End Using
                         End Function)
        ' DOC1 to DOC4 map to skintype 1 to 4 and DOC7 maps to "no paper". SKIN9 falls back to
        ' skintype 1, an empty date stays empty, and record 5 (ARDEA) is not written.
        Assert.Equal({Header,
                      "1,USER,skintype 1,skintype 1,2020-01-02 03:04:05,full",
                      "2,USER,skintype 3,skintype 2,,half",
                      "3,USER,skintype 4,skintype 4,2099-12-31 00:00:00,full",
                      "4,USER,no paper,skintype 1,,half"}, lines)
    End Sub

    <Fact>
    Public Sub ArdeaPasswordsRoundTrip()
        ' For each key, the ciphertext must differ from the input and must decrypt back to it
        ' exactly, spaces and punctuation included.
        For Each key In {1, 40, 74}
            Dim secret = Dallevio.Encryption.Encryption("Pass word 9!", key, "ARDEA")
            Assert.NotEqual("Pass word 9!", secret)
            Assert.Equal("Pass word 9!", Dallevio.Encryption.Decryption(secret, key, "ARDEA"))
        Next
        ' An empty input yields an empty output in both directions.
        Assert.Equal("", Dallevio.Encryption.Encryption("", 5, "ARDEA"))
        Assert.Equal("", Dallevio.Encryption.Decryption("", 5, "ARDEA"))
    End Sub
End Class
