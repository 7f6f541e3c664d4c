Imports System.IO
Imports PowDLL

''' <summary>
''' The Library collection runs its tests one at a time, since they share the library's static
''' settings and each test resets them in its constructor.
''' </summary>
<Collection("Library")>
Public Class LibraryCoreTests
    Private ReadOnly pft As New PowderFileTypes
    Private ReadOnly dir As String = NewFolder()

    Public Sub New()
        ResetSettings()
    End Sub

    <Fact>
    Public Sub SmallUtilities()
        ' A space and the given comma both split the text, and a number in exponent form comes
        ' back as a plain number: 2.5E+02 becomes 250.
        Assert.Equal({"1", "250", "3"}, PowderFileTypes.SplitString("1 2.5E+02,3", {","c}))
        Assert.True(PowderFileTypes.CheckForDateNumbers("d:20261215.raw"))
        Assert.False(PowderFileTypes.CheckForDateNumbers("d:2026x215.raw"))
        Assert.Equal(".", PowderFileTypes.ReadDecimalSymbol())
        ' The command's output is returned with its closing line feed kept.
        Assert.Equal("hello" & vbLf, PowderFileTypes.ExecuteCommand("echo", "hello"))
    End Sub

    <Fact>
    Public Sub WritingToAnExistingNameWritesTheNextNumberedName()
        Dim target As String = Path.Combine(dir, "p.xy")
        Assert.True(pft.WriteDataToFile(Pattern(), target, PowderFileTypes.ShowErrors.DontShowErr))
        ' The second write finds p.xy already there, so it writes p_1.xy with the same content
        ' instead of failing.
        Assert.True(pft.WriteDataToFile(Pattern(), target, PowderFileTypes.ShowErrors.DontShowErr))
        Assert.True(File.Exists(Path.Combine(dir, "p_1.xy")))
        Assert.Equal(File.ReadAllText(target), File.ReadAllText(Path.Combine(dir, "p_1.xy")))
    End Sub

    <Fact>
    Public Sub RefusedNamesReturnFalse()
        ' A name without a folder and an unknown extension are both refused before any file is
        ' made, as the empty folder below confirms.
        Assert.False(pft.WriteDataToFile(Pattern(), "p.xy", PowderFileTypes.ShowErrors.DontShowErr))
        Assert.False(pft.WriteDataToFile(Pattern(), Path.Combine(dir, "p.abc"), PowderFileTypes.ShowErrors.DontShowErr))
        Assert.Empty(Directory.GetFiles(dir))
        Dim loaded As Object = Nothing
        Assert.False(pft.LoadDataFromFile(" ", loaded, PowderFileTypes.ShowErrors.DontShowErr))
        Assert.False(pft.LoadDataFromFile(Path.Combine(dir, "missing.xy"), loaded, PowderFileTypes.ShowErrors.DontShowErr))
    End Sub
End Class
