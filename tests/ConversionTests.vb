Imports System.IO

Public Class ConversionTests

    ''' <summary>A day already in the cache is converted without asking the server.</summary>
    <Fact>
    Sub CachedDayBecomesOneLinePerStockWithAndWithoutSuffix()
        ' The cache folders are filled directly with WriteDay, and the download URL points at a
        ' port where nothing listens, so every converted line must come from the cache.
        Dim day = #1/7/1998#, doubled = #1/8/1998#
        ' BBCA has no first trade, so its open, high and low all fall back to Prev:
        ' 01/07/1998,BBCA,1500,1500,1500,1500,0. OLDX is marked deleted and gets no line.
        Dim stocks = {New Stock("AALI", 5000, 5050, 5200, 4950, 5100, 120000), New Stock("BBCA", 1500, Nothing, 0, 0, 1500, 0),
                      New Stock("OLDX", 10, 10, 10, 10, 10, 5, deleted:=True), New Stock("TLKM", 2300, 2325, 2350, 2275, 2300, 9876500)}
        Dim target = TempFolder()
        ' The doubled day lists AALI twice, and that duplicate is what makes its conversion fail.
        Dim cached = WriteDay(CacheFolder(day), day, stocks).Concat(
                     WriteDay(CacheFolder(doubled), doubled, {stocks(0), stocks(1), stocks(0)}))
        Try
            Using New SavedSettings()
                SetRegSetting("BEIDownloadURL", $"http://127.0.0.1:{FreePort()}/")
                RunBehindTicketCheck(
                    Sub(main, dialog)
                        Dim text = Path.Combine(target, "MS980107.TXT")
                        Download(main, day, day, target)
                        Assert.Equal(ExpectedText(day, stocks, False), File.ReadAllText(text))
                        ' The same file is rewritten, with each code now ending in .JK.
                        Download(main, day, day, target, suffix:=True)
                        Assert.Equal(ExpectedText(day, stocks, True), File.ReadAllText(text))
                        Assert.Empty(Messages)
                        ' A stock code twice in the summary fails the day: the header stays alone and the run says so.
                        Download(main, doubled, doubled, target)
                        Assert.Equal(ExpectedText(doubled, {}, False), File.ReadAllText(Path.Combine(target, "MS980108.TXT")))
                        Assert.Equal({"Konversi data BEI tanggal 1998/01/08 gagal. Proses download dihentikan."}, Messages)
                    End Sub)
            End Using
        Finally
            ' Only the written files are deleted, as CacheFolder is one folder per year shared by
            ' every test.
            For Each file In cached
                IO.File.Delete(file)
            Next
            Directory.Delete(target, True)
        End Try
    End Sub

End Class
