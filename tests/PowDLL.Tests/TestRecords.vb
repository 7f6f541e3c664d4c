Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports PowDLL
Imports PowDLL.PowderDFile

''' <summary>The pattern every writer test writes, and the shared settings it starts from.</summary>
Public Module TestRecords
    Public ReadOnly Intensities As Decimal() = {100, 200, 300, 400, 500, 600}

    ''' <summary>10 to 10.1 degrees by 0.02, Cu K-alpha1/K-alpha2 and ratio 0.5.</summary>
    Public Function Pattern() As AsciiFileType
        Dim rec As New AsciiFileType
        rec.XValues = {10D, 10.02D, 10.04D, 10.06D, 10.08D, 10.1D}
        rec.YValues = CType(Intensities.Clone(), Decimal())
        rec.Wavelength = {1.54056F, 1.54439F, 0.5F}
        Return rec
    End Function

    ''' <summary>The settings a program user has not touched, and en-US numbers as the program forces.</summary>
    Public Sub ResetSettings()
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
        PowderFileTypes.Transform = False
        PowderFileTypes.DoChangeAnode = False
        PowderFileTypes.TimePerStep = 0
        PowderFileTypes.COUNTS2CPS = False
        PowderFileTypes.CPS2COUNTS = False
        PowderFileTypes.ProtectOverwrite = False
        PowderFileTypes.HowManyExcelFiles = 0
        PowderFileTypes.ChannelA = 0
        PowderFileTypes.ChannelB = 0
    End Sub

    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "powdll-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Every number in the text, in order.</summary>
    Public Function Numbers(ByVal text As String) As Decimal()
        Return Regex.Matches(text, "-?\d+(\.\d+)?").Cast(Of Match)().Select(Function(m) Decimal.Parse(m.Value, CultureInfo.InvariantCulture)).ToArray()
    End Function
End Module
