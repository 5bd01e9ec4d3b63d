Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Public Class DownloadTests

    ''' <summary>
    ''' UNVR has no first trade, so it appears only in the summary archive and its line repeats 7300
    ''' for open, high and low.
    ''' </summary>
    Private Shared ReadOnly Stocks As Stock() = {New Stock("ASII", 10750, 10800, 10900, 10700, 10850, 250000), New Stock("UNVR", 7300, Nothing, 0, 0, 7300, 0)}

    ''' <summary>Runs body behind the ticket check, the stand-in serving the days' archives and the setting pointing at it.</summary>
    Private Sub WithServer(days As Date(), body As Action(Of FrmUtama, StubServer, String))
        ' WriteArchives lays out Stock_Summary/SS1998 and Stock_First_Trx/SO1998 under served,
        ' with one ZIP per day in each folder.
        Dim served = TempFolder(), target = TempFolder()
        For Each day In days
            WriteArchives(served, day, Stocks)
        Next
        Try
            ' Disposal kills the server before SavedSettings puts the registry values back.
            Using settings As New SavedSettings(), server As New StubServer(served)
                SetRegSetting("BEIDownloadURL", $"http://127.0.0.1:{server.Port}/")
                RunBehindTicketCheck(Sub(main, dialog) body(main, server, target))
            End Using
        Finally
            ' The run leaves each day's extracted DBF files in the shared cache; deleting them
            ' keeps a later test from finding the day already cached.
            For Each day In days
                For Each kind In {"SO", "SS"}
                    File.Delete(Path.Combine(CacheFolder(day), kind & day.ToString("yyMMdd") & ".DBF"))
                Next
            Next
            Directory.Delete(served, True)
            Directory.Delete(target, True)
        End Try
    End Sub

    ''' <summary>
    ''' Names are sorted so that comparisons don't depend on directory order.
    ''' </summary>
    Private Shared Function Files(folder As String) As String()
        Return Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Sub RangeGetsEachTradingDayOnceAndTheCacheServesItAgain()
        ' In 1998 these are a Friday, a Monday and a Wednesday; Tuesday 1/13 is left without
        ' archives.
        Dim days = {#1/9/1998#, #1/12/1998#, #1/14/1998#}
        WithServer(days,
            Sub(main, server, target)
                Dim shown As New List(Of String)
                AddHandler main.BackgroundWorker1.ProgressChanged, Sub() shown.Add(main.ToolStripStatusLabel1.Text & " " & main.ToolStripProgressBar1.Value)
                ' Temporary files that already exist are set aside, so only the run's own files
                ' are checked.
                Dim temporary = Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp")
                Download(main, #1/9/1998#, #1/14/1998#, target)
                ' The 404's empty download is not left behind.
                Assert.DoesNotContain(Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp").Except(temporary), Function(f) New FileInfo(f).Length = 0)
                ' 1998/01/13 has no archives (404) and 10 and 11 are a weekend.
                Assert.Equal({"MS980109.TXT", "MS980112.TXT", "MS980114.TXT"}, Files(target))
                For Each day In days
                    Assert.Equal(ExpectedText(day, Stocks, False), File.ReadAllText(Path.Combine(target, "MS" & day.ToString("yyMMdd") & ".TXT")))
                Next
                ' The run walks from the end date back to the start; the weekend days 11 and 10
                ' report no step of their own.
                Assert.Equal({"Start Downloading... 0", "Downloading data BEI tanggal 1998/01/14 ... 0", "Downloading data BEI tanggal 1998/01/13 ... 20",
                              "Downloading data BEI tanggal 1998/01/12 ... 40", "Downloading data BEI tanggal 1998/01/09 ... 100", "Download finish 100"}, shown)
                Assert.Equal("Ready", main.ToolStripStatusLabel1.Text)
                ' Log lines arrive through redirected output after the replies, hence the wait.
                ' Seven requests: two archives for each of the three days, plus the one 404 for
                ' 1/13, whose summary is then not asked for.
                WaitUntil(Function() server.Requests.Count >= 7, 10)
                Assert.Equal(7, server.Requests.Count)

                ' Again: the cached days ask for nothing, only the missing one is asked for again.
                server.Requests.Clear()
                Download(main, #1/9/1998#, #1/14/1998#, target)
                WaitUntil(Function() server.Requests.Count >= 1, 10)
                Assert.Equal({"GET /Stock_First_Trx/SO1998/SO980113.ZIP 404"}, server.Requests)
                ' The 404 day still yields no file.
                Assert.Equal(3, Files(target).Length)
            End Sub)
    End Sub

    <Fact>
    Sub ChecksStopARunWithTheirMessages()
        ' A Friday.
        Dim day = #1/16/1998#
        Using New SavedSettings()
            ' These stored values must be left untouched by the refused runs below.
            SetRegSetting("BEIWebTimeOut", "77")
            SetRegSetting("BEIAddJKSuffix", "False")
            WithServer({day},
                Sub(main, server, target)
                    Dim check =
                        Sub(from As Date, folder As String, timeout As String, message As String)
                            Messages.Clear()
                            Download(main, from, day, folder, suffix:=True, timeout:=timeout)
                            Assert.Equal({message}, Messages)
                        End Sub
                    ' A start after the end date.
                    check(day.AddDays(1), target, "30", "Tanggal tidak valid. Proses download dihentikan.")
                    check(day, target, "abc", "Invalid Timeout value!")
                    ' A number is refused too, not only text.
                    check(day, target, "5", "Invalid Timeout value!")
                    Assert.Equal("77", GetRegSetting("BEIWebTimeOut"))
                    Assert.Equal("False", GetRegSetting("BEIAddJKSuffix"))
                    check(day, Path.Combine(target, "missing"), "30", "Download folder tidak valid. Proses download dihentikan.")
                    Assert.Empty(Files(target))
                    ' None of the refused runs wrote a file or reached the server.
                    Assert.Empty(server.Requests)

                    Messages.Clear()
                    Download(main, day, day, target, suffix:=True, timeout:="45")
                    Assert.Equal({"MS980116.TXT"}, Files(target))
                    Assert.Equal("45", GetRegSetting("BEIWebTimeOut"))
                    ' Only a run that passes its checks stores the timeout and suffix it used.
                    Assert.Equal("True", GetRegSetting("BEIAddJKSuffix"))
                    ' Only the weekend or Monday-morning prompt may have been answered.
                    Assert.All(Messages, Sub(m) Assert.StartsWith("Server BEI pada hari libur", m))
                End Sub)
        End Using
    End Sub

    <Fact>
    Sub StopEndsTheRunBeforeTheStartDate()
        ' The ten weekdays from 2/2 to 2/13, 1998: Monday to Friday, twice.
        Dim days = Enumerable.Range(0, 12).Select(Function(i) #2/2/1998#.AddDays(i)).Where(Function(d) d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday).ToArray()
        WithServer(days,
            Sub(main, server, target)
                ' Stop is pressed at a progress report whenever the button reads &Stop, that is,
                ' while the run is going.
                AddHandler main.BackgroundWorker1.ProgressChanged, Sub() If main.BtGo.Text = "&Stop" Then Click(main.BtGo)
                Download(main, days.First(), days.Last(), target)
                ' Because the run goes backwards from 2/13, stopping it leaves at most eight files
                ' and never reaches 2/2.
                Assert.InRange(Files(target).Length, 0, days.Length - 2)
                Assert.DoesNotContain("MS980202.TXT", Files(target))
                Assert.DoesNotContain(server.Requests, Function(r) r.Contains("980202"))
                Assert.Equal("Ready", main.ToolStripStatusLabel1.Text)
            End Sub)
    End Sub

    <Fact>
    Sub ExtractFindsTheEntryWithoutRegardToCaseAndFailsOtherwise()
        ' damaged holds the archive's first 40 bytes, written below.
        Dim folder = TempFolder(), zip = Path.Combine(folder, "SO980105.ZIP"), damaged = Path.Combine(folder, "damaged.ZIP")
        Try
            Using stream As New ZipOutputStream(File.Create(zip))
                stream.PutNextEntry(New ZipEntry("so980105.dbf"))
                stream.Write({1, 2, 3}, 0, 3)
            End Using
            File.WriteAllBytes(damaged, File.ReadAllBytes(zip).Take(40).ToArray())
            ' The archive has no entry of that name.
            Assert.False(MdlZip.ExtractFile(zip, "SS980105.DBF", folder))
            ' A cut-off archive gives False, not an exception.
            Assert.False(MdlZip.ExtractFile(damaged, "SO980105.DBF", folder))
            ' The entry stored under a lower-case name is found by the upper-case one and keeps
            ' its stored name when extracted.
            Assert.True(MdlZip.ExtractFile(zip, "SO980105.DBF", folder))
            Assert.Equal({1, 2, 3}, File.ReadAllBytes(Path.Combine(folder, "so980105.dbf")).Select(Function(b) CInt(b)))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
