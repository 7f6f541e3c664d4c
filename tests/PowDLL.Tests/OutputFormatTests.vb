Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports NPOI.HSSF.UserModel
Imports PowDLL
Imports PowDLL.PowderDFile

''' <summary>
''' One test per output format, each through WriteDataToFile as the program's conversions reach it.
''' Numbers that the library formats with its hidden patterns are compared as numbers.
''' </summary>
<Collection("Library")>
Public Class OutputFormatTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test runs NewFolder and ResetSettings
    ''' afresh and gets its own writer.
    ''' </summary>
    Private ReadOnly pft As New PowderFileTypes
    Private ReadOnly dir As String = NewFolder()

    Public Sub New()
        ResetSettings()
    End Sub

    ''' <summary>
    ''' Writes the shared pattern, or rec when one is given, to p.&lt;ext&gt; in the test's folder
    ''' and asserts that the write succeeded. Only the extension differs between the formats' calls.
    ''' </summary>
    Private Function Write(ByVal ext As String, Optional ByVal rec As AsciiFileType = Nothing) As String
        Dim target As String = Path.Combine(dir, "p." & ext)
        Assert.True(pft.WriteDataToFile(If(rec, Pattern()), target, PowderFileTypes.ShowErrors.DontShowErr))
        Return target
    End Function

    ''' <summary>
    ''' Returns the written file's lines, so the asserts can index them from the first line.
    ''' </summary>
    Private Function Lines(ByVal ext As String, Optional ByVal rec As AsciiFileType = Nothing) As String()
        Return File.ReadAllLines(Write(ext, rec))
    End Function

    <Fact>
    Public Sub XyWritesOneLinePerPoint()
        ' The expected lines show the shared pattern: six points from 10 to 10.1 in steps of 0.02,
        ' with intensities 100 to 600, each written with four decimals.
        Assert.Equal({"10.0000,100.0000", "10.0200,200.0000", "10.0400,300.0000", "10.0600,400.0000", "10.0800,500.0000", "10.1000,600.0000"}, Lines("xy"))
    End Sub

    <Fact>
    Public Sub CountsToCpsDividesByTheTimePerStep()
        PowderFileTypes.COUNTS2CPS = True
        PowderFileTypes.TimePerStep = 2
        ' Each intensity is divided by the time per step, so 100 / 2 gives 50, while the x values
        ' stay as they were.
        Assert.Equal({"10.0000,50.0000", "10.0200,100.0000", "10.0400,150.0000", "10.0600,200.0000", "10.0800,250.0000", "10.1000,300.0000"}, Lines("xy"))
    End Sub

    <Fact>
    Public Sub Dbw()
        Dim l As String() = Lines("dbw")
        ' The first line holds start, step and end, and the second line holds the intensities.
        Assert.Equal({10D, 0.02D, 10.1D}, Numbers(l(0)))
        Assert.Equal({100D, 200D, 300D, 400D, 500D, 600D}, Numbers(l(1)))
    End Sub

    <Fact>
    Public Sub Gsas()
        Dim l As String() = Lines("gsas")
        Assert.Equal(ChrW(12), l(0))
        ' After the form-feed line, the tab-separated header gives 6 points on 1 line of values.
        Assert.Equal({"BANK", "1", "6", "1", "TYPE", "NCHAN= 1000.00", "2.00", "STD"}, l(1).Split(ControlChars.Tab))
        Assert.Equal(Intensities, Numbers(l(2)))
    End Sub

    <Fact>
    Public Sub GsasHeaderCountsTheLinesOfEightValues()
        Dim rec As AsciiFileType = Pattern()
        ' Nine points need two lines of eight values. The header's fourth field must therefore
        ' equal the line count, which is the file's length less the form-feed line and the header
        ' line.
        rec.XValues = Enumerable.Range(0, 9).Select(Function(i) 10D + 0.02D * i).ToArray()
        rec.YValues = Enumerable.Repeat(100D, 9).ToArray()
        Dim l As String() = Lines("gsas", rec)
        Assert.Equal(l.Length - 2, CInt(l(1).Split(ControlChars.Tab)(3)))
    End Sub

    <Fact>
    Public Sub Cpi()
        Dim l As String() = Lines("cpi")
        Assert.Equal("CPInfo Ver. 1c", l(0))
        ' Start, end and step each come first on the second, third and fourth lines. The
        ' intensities follow the SCANDATA line with two decimals each.
        Assert.Equal({10D, 10.1D, 0.02D}, {Numbers(l(1))(0), Numbers(l(2))(0), Numbers(l(3))(0)})
        Dim data As Integer = Array.IndexOf(l, "SCANDATA") + 1
        Assert.Equal({"100.00", "200.00", "300.00", "400.00", "500.00", "600.00"}, l.Skip(data).ToArray())
    End Sub

    <Fact>
    Public Sub CinWritesChannels()
        PowderFileTypes.ChannelA = 0.01D
        PowderFileTypes.ChannelB = 0.5D
        ' Each channel is (x - ChannelB) / ChannelA, so (10 - 0.5) / 0.01 = 950 and 10.02 gives
        ' 952.
        Assert.Equal({"950, 100", "952, 200", "954, 300", "956, 400", "958, 500", "960, 600"}, Lines("cin"))
    End Sub

    <Fact>
    Public Sub EdxWritesEnergies()
        PowderFileTypes.ChannelA = 0.01D
        PowderFileTypes.ChannelB = 0.5D
        Dim rec As AsciiFileType = Pattern()
        ' Here X holds channels, and each one is turned into an energy as ChannelA * x + ChannelB:
        ' 0.01 * 1000 + 0.5 = 10.5, then 0.02 more for every second channel.
        rec.XValues = {1000D, 1002D, 1004D, 1006D, 1008D, 1010D}
        Dim l As String() = Lines("edx", rec)
        Assert.Equal(6, l.Length)
        For i As Integer = 0 To 5
            Assert.Equal({10.5D + 0.02D * i, Intensities(i)}, Numbers(l(i)))
        Next
    End Sub

    <Fact>
    Public Sub Mdi()
        Dim l As String() = Lines("mdi")
        ' The second line starts with the start and the step before its first '<'. The third line
        ' has the end and the point count after its first '%'.
        Assert.Equal({10D, 0.02D}, Numbers(l(1).Split("<"c)(0)))
        Assert.Equal({10.1D, 6D}, Numbers(l(2).Split("%"c)(1)))
        Assert.Equal(Intensities, Numbers(l(3)))
    End Sub

    <Fact>
    Public Sub XrdmlIsWellFormedWithTheRecordsPositionsAndIntensities()
        Dim doc As New XmlDocument
        doc.Load(Write("xrdml"))
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ' The XPath needs a prefix bound to the document's default namespace, or it finds no
        ' element.
        ns.AddNamespace("x", "http://www.xrdml.com/XRDMeasurement/1.0")
        Dim points As XmlNode = doc.SelectSingleNode("//x:scan/x:dataPoints", ns)
        ' Positions are written without trailing zeros, and the intensities are written as one
        ' space-separated list.
        Assert.Equal("10", points.SelectSingleNode("x:positions/x:startPosition", ns).InnerText)
        Assert.Equal("10.1", points.SelectSingleNode("x:positions/x:endPosition", ns).InnerText)
        Assert.Equal("100 200 300 400 500 600", points.SelectSingleNode("x:intensities", ns).InnerText)
        Assert.Equal("1.54056", doc.SelectSingleNode("//x:usedWavelength/x:kAlpha1", ns).InnerText)
    End Sub

    <Fact>
    Public Sub Ard()
        Dim l As String() = Lines("ard")
        ' The header gives start, end, step, start again and the wavelength. Each data line is x,
        ' intensity and 0.
        Assert.Equal({10D, 10.1D, 0.02D, 10D, 1.54056D}, Numbers(l(1)))
        Dim data As String() = l.Skip(Array.IndexOf(l, "Data:") + 1).ToArray()
        Assert.Equal(6, data.Length)
        For i As Integer = 0 To 5
            Assert.Equal({10D + 0.02D * i, Intensities(i), 0D}, Numbers(data(i)))
        Next
    End Sub

    <Fact>
    Public Sub Plv()
        Dim l As String() = Lines("plv")
        Assert.StartsWith("PLV ", l(0))
        ' Header lines are matched whole, so the five-decimal format and the eV unit are both
        ' checked.
        Assert.Contains("start = 10.00000 eV", l)
        Assert.Contains("stop = 10.10000 eV", l)
        Assert.Contains("step = 0.02000 eV", l)
        Dim data As String() = l.Skip(Array.IndexOf(l, "fixed format for xystep") + 1).ToArray()
        ' Each data line after the marker line is x and intensity separated by a single space.
        Assert.Equal({"10 100", "10.02 200", "10.04 300", "10.06 400", "10.08 500", "10.10 600"}, data)
    End Sub

    <Fact>
    Public Sub Xdd()
        Dim l As String() = Lines("xdd")
        Assert.StartsWith("Alpha1=", l(0))
        ' The second line holds start, step and end, and the third holds the intensities.
        Assert.Equal({10D, 0.02D, 10.1D}, Numbers(l(1)))
        Assert.Equal(Intensities, Numbers(l(2)))
    End Sub

    <Fact>
    Public Sub UxdWritesItsStepSizeAndOneIntensityPerLine()
        Dim l As String() = Lines("uxd")
        ' The step is read after the ';Stepsize' label on the first line, and the six intensities
        ' follow one per line.
        Assert.Equal(0.02D, Numbers(l(0).Split({";Stepsize"}, StringSplitOptions.None)(1))(0))
        Assert.Equal(Intensities, l.Skip(1).Take(6).Select(Function(s) Decimal.Parse(s.Trim())).ToArray())
    End Sub

    <Fact>
    Public Sub GsaPairsIntensitiesWithTheRecordsSigma()
        Dim rec As AsciiFileType = Pattern()
        ' Each sigma value comes right after its intensity on the third line, and the second line
        ' begins with the point count.
        rec.Sigma = {1D, 2D, 3D, 4D, 5D, 6D}
        Dim l As String() = Lines("gsa", rec)
        Assert.Equal("CPS", l(0))
        Assert.Equal(6D, Numbers(l(1))(0))
        Assert.Equal({100D, 1D, 200D, 2D, 300D, 3D, 400D, 4D, 500D, 5D, 600D, 6D}, Numbers(l(2)))
    End Sub

    <Fact>
    Public Sub Dat()
        Dim l As String() = Lines("dat")
        Assert.StartsWith(": ALPHA1 VALUE", l(0))
        ' Start, step and end come before DAT2 on the second line. Every later line ends in ': 1'
        ' after its intensities.
        Assert.Equal({10D, 0.02D, 10.1D}, Numbers(l(1).Split({"DAT2"}, StringSplitOptions.None)(0)))
        Assert.Equal({"100", "200", "300", "400", "500", "600"}, l.Skip(2).SelectMany(Function(s) s.Split(":"c)(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).ToArray())
        Assert.All(l.Skip(2), Sub(s) Assert.EndsWith(": 1", s))
    End Sub

    <Fact>
    Public Sub Xda()
        Dim l As String() = Lines("xda")
        Assert.Equal("XDA", l(0))
        ' The second line holds start, end, step and 1.
        Assert.Equal({10D, 10.1D, 0.02D, 1D}, Numbers(l(1)))
        Assert.Equal(Intensities, Numbers(l(2)))
    End Sub

    <Fact>
    Public Sub Rig()
        Dim text As String = File.ReadAllText(Write("rig"))
        Assert.StartsWith("_Riquet_data_", text)
        ' Each range value is read from just after its key, wherever the key sits in the text.
        For Each pair In {Tuple.Create("min", 10D), Tuple.Create("max", 10.1D), Tuple.Create("inc", 0.02D)}
            Dim key As String = "_pd_meas_2theta_range_" & pair.Item1 & "="
            Assert.Equal(pair.Item2, Numbers(text.Substring(text.IndexOf(key) + key.Length))(0))
        Next
        ' The file is read again as lines: the intensities are on the second line, and _end closes
        ' the file.
        Dim l As String() = File.ReadAllLines(Path.Combine(dir, "p.rig"))
        Assert.Equal(Intensities, Numbers(l(1)))
        Assert.Equal("_end", l(2))
    End Sub

    <Fact>
    Public Sub RdMirrorsTheRdReadersLayout()
        ' The bytes skipped between blocks go unchecked. The doubles are the two wavelengths and
        ' their ratio, then step, start and end. Each intensity is stored as an unsigned 32-bit
        ' integer holding a thousand times its value.
        Using r As New BinaryReader(File.OpenRead(Write("rd")))
            Assert.Equal("V3RD", New String(r.ReadChars(4)))
            r.ReadBytes(5)
            Assert.Equal({1.54056F, 1.54439F, 0.5F}, {CSng(r.ReadDouble()), CSng(r.ReadDouble()), CSng(r.ReadDouble())})
            r.ReadBytes(4)
            Assert.Equal({0.02D, 10D, 10.1D}, {CDec(r.ReadDouble()), CDec(r.ReadDouble()), CDec(r.ReadDouble())})
            r.ReadBytes(4)
            For Each y As Decimal In Intensities
                ' An intensity of 100, for example, is stored as 100000.
                Assert.Equal(CUInt(y * 1000), r.ReadUInt32())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CommaDecimalCultureStillWritesDecimalPoints()
        ' The German culture uses a comma as its decimal separator, so every number below must
        ' still come out with a point to pass.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("de-DE")
        Try
            PowderFileTypes.ChannelA = 0.01D
            PowderFileTypes.ChannelB = 0.5D
            Dim rec As AsciiFileType = Pattern()
            rec.YValues(0) = 100.5D
            ' 100.5 has a decimal part, which is where a comma would show up.
            Assert.Equal("10.0000,100.5000", Lines("xy", rec)(0))
            Dim plv As String() = Lines("plv", rec)
            Assert.Contains("step = 0.02000 eV", plv)
            Assert.Equal("10.02 200", plv(Array.IndexOf(plv, "fixed format for xystep") + 2))
            Assert.Equal("950, 100.5", Lines("cin", rec)(0))
            ' With X read as channels, the first point gives 0.01 * 10 + 0.5 = 0.60.
            Assert.Equal("0.60, 100.5", Lines("edx", rec)(0))
        Finally
            ' This runs even when an assert fails.
            ResetSettings()
        End Try
    End Sub

    <Fact>
    Public Sub AFailedWriteReturnsFalseAndLeavesItsFileClosed()
        ' The anode change stops in the grid routine (hidden values) after each writer has opened
        ' its file; CIN stops on its unset ChannelA and RD on the negative intensity.
        PowderFileTypes.DoChangeAnode = True
        PowderFileTypes.iAnodeTypeFrom = 0
        PowderFileTypes.iAnodeTypeTo = 1
        Dim rec As AsciiFileType = Pattern()
        rec.YValues(0) = -1D
        For Each ext As String In {"xy", "cpi", "dbw", "xdd", "xda", "mdi", "uxd", "gsas", "gsa", "dat", "rig", "ard", "plv", "cin", "rd"}
            Dim target As String = Path.Combine(dir, "p." & ext)
            Assert.False(pft.WriteDataToFile(rec, target, PowderFileTypes.ShowErrors.DontShowErr), ext)
            ' Opening the file with no sharing throws while the writer still holds it, so this
            ' line checks that the failed write closed its file.
            File.Open(target, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        Next
    End Sub

    <Fact>
    Public Sub XlsAddsAColumnPairPerFileOfABatch()
        ' The writer names its workbook after the second it writes in, so the second file of the
        ' batch joins the first only within that second.
        Dim books As String() = {}
        ' Up to three tries, each from an empty folder, so a pair of writes that falls on both
        ' sides of a second's boundary does not fail the test.
        For attempt As Integer = 1 To 3
            For Each f As String In Directory.GetFiles(dir) : File.Delete(f) : Next
            ' The values 0 and then 1 make these two writes the first and the second file of one
            ' batch.
            PowderFileTypes.HowManyExcelFiles = 0
            Write("xls")
            PowderFileTypes.HowManyExcelFiles = 1
            Write("xls")
            ' Both writes went into one workbook only when exactly one temp*.xls exists.
            books = Directory.GetFiles(dir, "temp*.xls")
            If books.Length = 1 Then Exit For
        Next
        Assert.Single(books)
        Dim sheet As NPOI.SS.UserModel.ISheet
        Using fs As FileStream = File.OpenRead(books(0))
            sheet = New HSSFWorkbook(fs).GetSheetAt(0)
        End Using
        Assert.Equal("Pow Data", sheet.SheetName)
        ' Each file takes two columns: its name in row 3, then x and intensity from row 7 on. The
        ' second file starts at column 2.
        For Each col As Integer In {0, 2}
            Assert.Equal("p.xls", sheet.GetRow(3).GetCell(col).StringCellValue)
            For i As Integer = 0 To 5
                ' The x values are compared to six decimal places, because 0.02 * i is not exact
                ' as a Double.
                Assert.Equal(10 + 0.02 * i, sheet.GetRow(7 + i).GetCell(col).NumericCellValue, 6)
                Assert.Equal(CDbl(Intensities(i)), sheet.GetRow(7 + i).GetCell(col + 1).NumericCellValue)
            Next
        Next
    End Sub
End Class
