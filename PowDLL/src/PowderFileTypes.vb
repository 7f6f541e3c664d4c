' Holds shared settings for converting powder data files, plus one conversion entry point. Most
' settings are filled once, when the type is first used, by reading values from NumericBlobReader
' at fixed offsets: 4-byte integers and singles, then 8-byte doubles. DoFileConversion reads the
' source with ReadThisFileInfo and hands the resulting pattern to WriteThisFileInfo for the
' destination.
Imports C1.C1Excel
Imports PowDLL.PowderDFile
Imports PowDLL.PowderDFile.PowderConstants
Imports Singletons
Partial Public Class PowderFileTypes
    ''' <summary>
    ''' Each stored integer becomes a Boolean by testing for nonzero, so any value other than 0
    ''' means True.
    ''' </summary>
    Public Shared AskForALPHA As Boolean = NumericBlobReader.ReadInt32(2808) <> 0
    Public Shared ProtectOverwrite As Boolean = NumericBlobReader.ReadInt32(2812) <> 0
    Public Shared DefaultAlpha1 As Single = NumericBlobReader.ReadSingle(2816)
    Public Shared DefaultAlpha2 As Single = NumericBlobReader.ReadSingle(2820)
    Public Shared DefaultRatio As Single = NumericBlobReader.ReadSingle(2824)
    Public Shared HowManyExcelFiles As Integer = NumericBlobReader.ReadInt32(2828)
    Public Shared ScintagOrVMS As Integer = NumericBlobReader.ReadInt32(2832)
    Public Shared XYZOrMercury As Integer = NumericBlobReader.ReadInt32(2836)
    ''' <summary>
    ''' Set to the time the type is initialized, not refreshed for each conversion.
    ''' </summary>
    Public Shared FileDateTime As DateTime = Now
    Public Shared Correct0to1counts As Boolean = NumericBlobReader.ReadInt32(2840) <> 0
    Public Shared LinesToIgnoreXY As Integer = NumericBlobReader.ReadInt32(2844)
    Public Shared ColumnsToIgnoreXY As Integer = NumericBlobReader.ReadInt32(2848)
    Public Shared FlipXY As Boolean = NumericBlobReader.ReadInt32(2852) <> 0
    ''' <summary>
    ''' CShort raises an overflow error if the stored Int32 lies outside the Short range.
    ''' </summary>
    Private Shared TempIntegerCounter As Short = CShort(NumericBlobReader.ReadInt32(2856))
    Public Shared ChannelA As Decimal
    Public Shared ChannelB As Decimal
    Private Shared _knownState As Integer = NumericBlobReader.ReadInt32(2860)
    Private _statusTimer As System.Windows.Forms.Timer
    Private Shared EsdList As New ArrayList
    Public Shared XHdfPath As String
    Public Shared YHdfPath As String

    'to change the anode we need these
    Public Shared DefaultGoniometerRadius As Single = NumericBlobReader.ReadSingle(2864)
    Public Shared DefaultCommonStepTime As Single = NumericBlobReader.ReadSingle(2868)
    Public Shared Transform As Boolean = NumericBlobReader.ReadInt32(2872) <> 0 'is y log-scaled (Sietronics)
    ''' <summary>
    ''' Doubles take 8 bytes each, so offsets step by 8 from 2876 to 2892, and the next integer sits
    ''' at 2900.
    ''' </summary>
    Public Shared xmin As Double = NumericBlobReader.ReadDouble(2876)
    Public Shared xmax As Double = NumericBlobReader.ReadDouble(2884)
    Public Shared DeltaX As Double = NumericBlobReader.ReadDouble(2892)
    Public Shared itype As Integer = NumericBlobReader.ReadInt32(2900) 'ANSTO: XRayGenerator type (for wavelength), Bruker: source type, Philips: X-Ray tube
    Public Shared iAnodeTypeFrom As Integer = NumericBlobReader.ReadInt32(2904)
    Public Shared iAnodeTypeTo As Integer = NumericBlobReader.ReadInt32(2908)
    Public Shared lAnodeTypeFromOther As Decimal
    Public Shared DoChangeAnode As Boolean = NumericBlobReader.ReadInt32(2912) <> 0
    'to account for the deficiency (?) in the Bragg-Brentano geometry we can use the Lorentz Polarization Correction factor
    Public Shared LPCorrection As Boolean = NumericBlobReader.ReadInt32(2916) <> 0
    'converions to be accounted for by the Lorentz Polarization Correction
    Public Shared CPS2COUNTS As Boolean = NumericBlobReader.ReadInt32(2920) <> 0
    Public Shared COUNTS2CPS As Boolean = NumericBlobReader.ReadInt32(2924) <> 0
    Public Shared TimePerStep As Single = NumericBlobReader.ReadSingle(2928)
    Public Shared suppressMsg As Boolean = NumericBlobReader.ReadInt32(2932) <> 0
    Public Shared alwaysXY As Boolean = NumericBlobReader.ReadInt32(2936) <> 0

    ''' <summary>
    ''' DontShowErr has value 0, so it is the default that DoFileConversion uses.
    ''' </summary>
    Public Enum ShowErrors
        DontShowErr
        ShowErrWarning
        ShowErr
    End Enum
    Public Function DoFileConversion(ByVal Source As String, ByVal Destination As String, Optional ByVal sE As ShowErrors = ShowErrors.DontShowErr) As Boolean
        ' Declared without a type, so it is Object; CType later fails if the read yields something
        ' other than an AsciiFileType.
        Dim pattern
        ' AndAlso short-circuits: if reading returns False, nothing is written and False is
        ' returned.
        Return ReadThisFileInfo(Source, pattern, sE) AndAlso WriteThisFileInfo(CType(pattern, AsciiFileType), Destination, sE)
    End Function
    ''' <summary>
    ''' Auto picks the ANSI or Unicode export for the platform; the caller passes a StringBuilder of
    ''' shortBufferSize characters to receive the short path.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32" (ByVal longPath As String, ByVal shortPath As System.Text.StringBuilder, ByVal shortBufferSize As Integer) As Integer
End Class
