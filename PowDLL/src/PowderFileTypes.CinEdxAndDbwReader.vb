' Reads and writes three plain-text powder pattern formats through structures that hold an evenly
' spaced x range (start, stop, step) and an array of intensities. The CIN and EDX readers split
' the whole file into decimals as alternating x,y pairs. They take start and step from the first
' two x values and keep only the y values. Their writers rebuild each x from LStart and LStep and
' convert it with the ChannelA and ChannelB values, rounding the result for CIN. The DBW reader
' takes start, step and stop from a header line and all remaining numbers as samples. Every method
' returns a PowderError code as a Byte and shows a message box only when sh is ShowErr.
Option Explicit On
Imports System.IO

Partial Public Class PowderFileTypes
    '---------------------------------------------------------------------------------
#Region "CIN"
    'This file type holds a single data table
    Private Structure fileCIN
        Dim LStart, LStop, LStep As Decimal
        ''' <summary>
        ''' Holds only the y values; x positions are implied by LStart plus a multiple of LStep.
        ''' </summary>
        Dim Samples() As Decimal
        Public Function FromFileToObject(ByVal Fname As String, _
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sIn As IO.StreamReader
            Dim xyValues() As Decimal
            Try
                sIn = New StreamReader(Fname)
                If Not CutStringIntoDecimals(sIn.ReadToEnd(), xyValues) Then
                    sIn.Close()
                    Return PowderError.SinCouldNotReadNextLineAsSingle
                End If
                ' Step is the gap between the first two x values, e.g. 10.00, 5, 10.02, 7 gives
                ' 0.02. Fewer than three numbers makes the indexing throw, which returns
                ' ExceptionInGeneral.
                LStep = xyValues(2) - xyValues(0)
                LStart = xyValues(0)
                ' With an even count of numbers, the second-to-last index is the last x, e.g. six
                ' values give index 4.
                LStop = xyValues(xyValues.GetUpperBound(0) - 1)
                ' Six values give an upper bound of 5, so 5 \ 2 = 2 and the array has three slots,
                ' one per pair.
                ReDim Samples(xyValues.GetUpperBound(0) \ 2)
                Dim ToIdx As Integer = 0
                ' Odd indices hold the y of each pair, so the x values are discarded after the
                ' range is taken.
                For i As Integer = 1 To xyValues.GetUpperBound(0) Step 2
                    Samples(ToIdx) = xyValues(i)
                    ToIdx += 1
                Next
                'Clean up the file
                sIn.Close()
            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return PowderError.ExceptionInGeneral
            End Try
            Return PowderError.Success
        End Function
        Public Function FromObjectToFile(ByVal Fname As String, _
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sOut As IO.StreamWriter = Nothing
            Try
                sOut = New StreamWriter(Fname)
                ' x is regenerated from LStart and LStep instead of being stored, so the output
                ' spacing is always uniform.
                Dim currentX As Decimal = LStart
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    ' Inverts x = channel * ChannelA + ChannelB to get a channel number, then
                    ' rounds it with Math.Round's default to-even rule. For example, ChannelA
                    ' 0.02, ChannelB 10 and x 10.04 give channel 2.
                    sOut.WriteLine(Math.Round((currentX - ChannelB) / ChannelA).ToString(Globalization.CultureInfo.InvariantCulture) + ", " + Samples(i).ToString(Globalization.CultureInfo.InvariantCulture))
                    currentX += LStep
                Next
                'Clean up the file
                sOut.Close()
            Catch ex As Exception
                ' Releases the file handle on failure; any lines already written stay in the file.
                If sOut IsNot Nothing Then sOut.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return PowderError.ExceptionInGeneral
            End Try
            Return PowderError.Success
        End Function
    End Structure
#End Region
    '--------------------------------------------------------------------------------
#Region "EDX"
    Private Structure fileEDX
        Dim LStart, LStop, LStep As Decimal
        Dim Samples() As Decimal
        Public Function FromFileToObject(ByVal Fname As String, _
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sIn As IO.StreamReader
            Dim xyValues() As Decimal
            Try
                sIn = New StreamReader(Fname)
                If Not CutStringIntoDecimals(sIn.ReadToEnd(), xyValues) Then
                    sIn.Close()
                    Return PowderError.SinCouldNotReadNextLineAsSingle
                End If
                ' Same pair layout as CIN: step from the first two x values, stop from the last x.
                LStep = xyValues(2) - xyValues(0)
                LStart = xyValues(0)
                LStop = xyValues(xyValues.GetUpperBound(0) - 1)
                ReDim Samples(xyValues.GetUpperBound(0) \ 2)
                Dim ToIdx As Integer = 0
                For i As Integer = 1 To xyValues.GetUpperBound(0) Step 2
                    Samples(ToIdx) = xyValues(i)
                    ToIdx += 1
                Next
                'Clean up the file
                sIn.Close()
            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return PowderError.ExceptionInGeneral
            End Try
            Return PowderError.Success
        End Function
        Public Function FromObjectToFile(ByVal Fname As String, _
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sOut As IO.StreamWriter = Nothing
            Try
                sOut = New StreamWriter(Fname)
                Dim currentX As Decimal = LStart
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    ' Unlike CIN, this applies the linear mapping forward, writing currentX *
                    ' ChannelA + ChannelB as the x column without rounding.
                    sOut.WriteLine((currentX * ChannelA + ChannelB).ToString(Globalization.CultureInfo.InvariantCulture) + ", " + Samples(i).ToString(Globalization.CultureInfo.InvariantCulture))
                    currentX += LStep
                Next
                'Clean up the file
                sOut.Close()
            Catch ex As Exception
                If sOut IsNot Nothing Then sOut.Close()
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return PowderError.ExceptionInGeneral
            End Try
            Return PowderError.Success
        End Function
    End Structure
#End Region
    '--------------------------------------------------------------------------------
#Region "DBW"
    Private Partial Structure fileDBW
        Dim LStart, LStop, LStep As Decimal
        Dim Samples() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single
        Public Function FromFileToObject(ByVal Fname As String, _
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim sIn As IO.StreamReader
            Try
                sIn = New StreamReader(Fname)
                ' Three slots for the first-line header in start, step, stop order.
                Dim headerValues(2) As Decimal
                If Not CutStringIntoDecimals(sIn.ReadLine(), headerValues) Then
                    sIn.Close()
                    Return PowderError.SinCouldNotReadNextLineAsSingle
                End If
                LStart = headerValues(0)
                LStep = headerValues(1)
                LStop = headerValues(2)
                ' Alpha1, Alpha2 and Ratio are fixed values and are never read from the file.
                Alpha1 = 0.001F
                Alpha2 = 0.0F
                Ratio = 1.0F
                ' Everything after the header goes straight into Samples; the count is not checked
                ' against the range given by LStart, LStep and LStop.
                If Not CutStringIntoDecimals(sIn.ReadToEnd(), Samples) Then
                    sIn.Close()
                    Return PowderError.SinCouldNotReadNextLineAsSingle
                End If
                'Clean up the file
                sIn.Close()
            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return PowderError.ExceptionInGeneral
            End Try
            Return PowderError.Success
        End Function
    End Structure
#End Region
    '--------------------------------------------------------------------------------
End Class
