Imports System.IO
Imports System.Reflection
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>One stock's row of a day's summary (SS) and, where it traded, of its first trades (SO).</summary>
Friend Class Stock
    Public Code As String
    Public Prev, High, Low, Close, Volume As Long
    Public First As Long?
    Public Deleted As Boolean

    Sub New(code As String, prev As Long, first As Long?, high As Long, low As Long, close As Long, volume As Long, Optional deleted As Boolean = False)
        Me.Code = code : Me.Prev = prev : Me.First = first : Me.High = high : Me.Low = low : Me.Close = close : Me.Volume = volume : Me.Deleted = deleted
    End Sub
End Class

''' <summary>Writes a day's dBase files and archives as the exchange lays them out, and what the program should make of them.</summary>
Friend Module Archives

    Function CacheFolder(day As Date) As String
        Return Path.Combine(Path.GetTempPath(), "BEICacheFolder", day.ToString("yyyy"))
    End Function

    ''' <summary>Writes SSyymmdd.DBF and SOyymmdd.DBF into folder; returns their paths.</summary>
    Function WriteDay(folder As String, day As Date, stocks As Stock()) As String()
        Directory.CreateDirectory(folder)
        Dim summary = Path.Combine(folder, "SS" & day.ToString("yyMMdd") & ".DBF")
        Dim first = Path.Combine(folder, "SO" & day.ToString("yyMMdd") & ".DBF")
        WriteDbf(summary, {("STK_DATE", "D"c, 8), ("STK_CODE", "C"c, 10), ("STK_PREV", "N"c, 12), ("STK_HIGH", "N"c, 12), ("STK_LOW", "N"c, 12),
                           ("STK_CLOS", "N"c, 12), ("STK_VOLM", "N"c, 15), ("STK_AMNT", "N"c, 18)},
                 stocks.Select(Function(s) (s.Deleted, New Object() {day, s.Code, s.Prev, s.High, s.Low, s.Close, s.Volume, s.Volume * s.Close})))
        WriteDbf(first, {("STK_CODE", "C"c, 10), ("STK_FIRST", "N"c, 12)},
                 stocks.Where(Function(s) s.First.HasValue).Select(Function(s) (False, New Object() {s.Code, s.First.Value})))
        Return {summary, first}
    End Function

    ''' <summary>A dBase III table: fields as (name, type, length), records as (deleted, values).</summary>
    Private Sub WriteDbf(file As String, fields As (Name As String, Type As Char, Length As Integer)(), records As IEnumerable(Of (Boolean, Object())))
        Dim rows = records.ToList()
        Using out As New BinaryWriter(IO.File.Create(file))
            out.Write(New Byte() {3, 98, 1, 2})
            out.Write(rows.Count)
            out.Write(CShort(33 + 32 * fields.Length))
            out.Write(CShort(1 + fields.Sum(Function(f) f.Length)))
            out.Write(New Byte(19) {})
            For Each field In fields
                out.Write(Encoding.ASCII.GetBytes(field.Name.PadRight(11, ChrW(0))))
                out.Write(CByte(AscW(field.Type)))
                out.Write(New Byte(3) {})
                out.Write(CByte(field.Length))
                out.Write(New Byte(14) {})
            Next
            out.Write(CByte(&HD))
            For Each row In rows
                out.Write(CByte(AscW(If(row.Item1, "*"c, " "c))))
                For i = 0 To fields.Length - 1
                    Dim value = row.Item2(i)
                    Dim text = If(TypeOf value Is Date, CDate(value).ToString("yyyyMMdd"), CStr(value))
                    out.Write(Encoding.ASCII.GetBytes(If(fields(i).Type = "C"c, text.PadRight(fields(i).Length), text.PadLeft(fields(i).Length))))
                Next
            Next
            out.Write(CByte(&H1A))
        End Using
    End Sub

    ''' <summary>Puts a day's two archives where the data server keeps an older month's.</summary>
    Sub WriteArchives(serverFolder As String, day As Date, stocks As Stock())
        Dim scratch = Path.Combine(serverFolder, "scratch")
        For Each dbf In WriteDay(scratch, day, stocks)
            Dim kind = Path.GetFileName(dbf).Substring(0, 2)
            Dim folder = Path.Combine(serverFolder, If(kind = "SO", "Stock_First_Trx", "Stock_Summary"), kind & day.ToString("yyyy"))
            Directory.CreateDirectory(folder)
            Using zip As New ZipOutputStream(File.Create(Path.Combine(folder, Path.ChangeExtension(Path.GetFileName(dbf), ".ZIP"))))
                zip.PutNextEntry(New ZipEntry(Path.GetFileName(dbf)))
                Dim data = File.ReadAllBytes(dbf)
                zip.Write(data, 0, data.Length)
            End Using
        Next
        Directory.Delete(scratch, True)
    End Sub

    ''' <summary>MSyymmdd.TXT as the charting programs expect it from the day's data.</summary>
    Function ExpectedText(day As Date, stocks As Stock(), suffix As Boolean) As String
        Dim lines = stocks.Where(Function(s) Not s.Deleted).Select(
            Function(s) String.Join(",", day.ToString("MM\/dd\/yyyy"), s.Code & If(suffix, ".JK", ""),
                                    If(s.First, s.Prev), If(s.First.HasValue, s.High, s.Prev), If(s.First.HasValue, s.Low, s.Prev), s.Close, s.Volume))
        Return String.Concat(lines.Prepend("<date>,<ticker>,<open>,<high>,<low>,<close>,<volume>").Select(Function(line) line & vbCrLf))
    End Function

    ''' <summary>Fills the form's inputs and presses Download (as a click does: the form is hidden behind the ticket dialog).</summary>
    Sub StartDownload(main As FrmUtama, from As Date, until As Date, folder As String, Optional suffix As Boolean = False, Optional timeout As String = "30")
        main.TbWebTimeout.Text = timeout
        main.CkJKSuffix.Checked = suffix
        main.TbTargetFolder.Text = folder
        main.DTPHingga.Value = until
        main.DTPDari.Value = from
        Click(main.BtGo)
    End Sub

    Sub Click(button As Button)
        GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty})
    End Sub

    ''' <summary>Downloads and waits until the form is idle again.</summary>
    Sub Download(main As FrmUtama, from As Date, until As Date, folder As String, Optional suffix As Boolean = False, Optional timeout As String = "30")
        StartDownload(main, from, until, folder, suffix, timeout)
        WaitUntil(Function() Idle(main))
    End Sub

    ' No run, and the inputs unlocked: their own state, as the ticket dialog disables the whole form.
    Function Idle(main As FrmUtama) As Boolean
        Dim unlocked = GetType(Control).GetField("is_enabled", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return Not main.BackgroundWorker1.IsBusy AndAlso main.BtGo.Text = "&Download" AndAlso
            {main.BtGo, main.TbWebTimeout, main.CkJKSuffix, main.TbTargetFolder, main.BtTargetFolder, main.DTPDari, main.DTPHingga}.All(Function(c) CBool(unlocked.GetValue(c)))
    End Function

    Function TempFolder() As String
        TempFolder = Path.Combine(Path.GetTempPath(), "bei-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(TempFolder)
    End Function
End Module
