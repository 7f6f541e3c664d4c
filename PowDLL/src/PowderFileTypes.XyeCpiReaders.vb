' Reads two text powder-pattern formats into structure fields. One is a column file with X, Y and
' error values on each row. The other has a header giving start, stop and step angles, then a
' marker line followed by intensities. Each reader reads header lines one at a time, passes the
' rest of the file to CutStringIntoDecimals and fills its arrays from the numbers returned.
' XYZOrMercury carries the wavelength-line choice between calls of the column reader, and Option
' Compare Text makes the marker match case-insensitive.
Option Compare Text

Imports System.Windows.Forms

Partial Public Class PowderFileTypes

    Partial Private Structure fileXYE
        '-------------------------------------
        Function FromFileToObject(Fname As String, Optional sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' Success returns True and every failure returns False, both converted to Byte, so
            ' failure reads as zero.
            Try
                Dim d As IO.StreamReader
                d = IO.File.OpenText(Fname)

                Dim tm As Timer
                tm = New Timer
                Dim str As String
                str = Strings.Titles.XyeWavelengthQuestion
                Dim Buttons As MsgBoxStyle
                Buttons = MsgBoxStyle.AbortRetryIgnore
                Dim title As String
                title = Strings.Titles.XyeQuestionTitle
                Dim x As MsgBoxResult
                ' Only when XYZOrMercury is neither True nor False is the user asked; a timer runs
                ' while the blocking MsgBox is open.
                If XYZOrMercury = True Then
                    x = MsgBoxResult.Ignore
                ElseIf XYZOrMercury = False Then
                    x = MsgBoxResult.Retry

                Else
                    tm.Interval = 5000
                    AddHandler tm.Tick, AddressOf tmTick
                    tm.Enabled = True

                    x = MsgBox(str, Buttons, title)
                    tm.Enabled = False
                    tm.Dispose()
                End If

                ' Retry means data starts at once and no wavelength is set. Abort and Ignore both
                ' read the first line with Val, which keeps only the leading number, so "1.5406 A"
                ' gives 1.5406. The answer is stored so later files skip the question.
                If x = MsgBoxResult.Retry Then
                    XYZOrMercury = False
                    Alpha1 = 0
                    Alpha2 = 0
                    Ratio = 0
                Else
                    'Abort Mercury
                    XYZOrMercury = True

                    Dim t As String
                    t = d.ReadLine()
                    Alpha1 = Val(t)
                    Alpha2 = 0
                    Ratio = 0
                End If


                Dim l As String
                l = ""

                ' Any nonzero LinesToIgnoreXY counts as true, and that many header lines are
                ' consumed.
                If LinesToIgnoreXY Then
                    For lineIndex As Integer = 1 To LinesToIgnoreXY
                        l += d.ReadLine

                    Next

                End If

                Dim s As Decimal()
                If CutStringIntoDecimals(d.ReadToEnd, s) = False Then
                    d.Close()
                    Return False
                End If

                Dim angles As ArrayList
                angles = New ArrayList

                Dim b As Long = UBound(s)

                ' ColumnsToIgnoreXY is the row width. With 3 (X Y E), k is 1, 4, 7…: s(0), s(3)…
                ' (X) go to angles and s(2), s(5)… (E) go to EsdList; Values takes s(1), s(4)…
                ' (Y) below.
                For k As Long = 1 To b Step ColumnsToIgnoreXY

                    Dim esdIndex As Integer
                    ' A trailing incomplete row puts s(k + 1) out of range, and the Catch then
                    ' returns False.
                    esdIndex = EsdList.Add(s(k + 1))
                    Dim f As Long
                    For f = k - 1 To k - 1
                        Dim angleIndex As Integer
                        angleIndex = angles.Add(s(f))
                    Next

                Next
                ' The step comes from the first two angles, so 10.00 and 10.02 give 0.02. A file
                ' with fewer than two rows throws here.
                LStep = angles.Item(1) - angles.Item(0)
                LStart = angles.Item(0)
                LStop = angles.Item(angles.Count - 1)


                ReDim Values(angles.Count \ 1 - 1)
                Dim j As Integer
                j = 0
                Dim i As Integer
                ' Row i's Y sits at i * ColumnsToIgnoreXY + 1, so with three columns row 2 reads
                ' s(7).
                For i = 0 To angles.Count - 1 Step 1

                    ' When Correct0to1counts is set, a zero count becomes 1 and other counts are
                    ' copied as they are.
                    If Correct0to1counts Then
                        If (s(i * ColumnsToIgnoreXY + 1) = 0) Then
                            Values(j) = CDec(1)

                        Else
                            Values(j) = s(i * ColumnsToIgnoreXY + 1)
                        End If
                    Else
                        Values(j) = s(i * ColumnsToIgnoreXY + 1)
                    End If
                    j = j + 1
                Next
                d.Close()


            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then MsgBox(ex.Message)

                Return False
            End Try
            Return True
        End Function
    End Structure
    Partial Private Structure fileCPI
        Dim LineBefore As String

        Dim LStart As Decimal

        Dim LStop As Decimal

        Dim LStep As Decimal

        Dim LineAfter As String

        Dim YValues() As Decimal

        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single
        Function FromFileToObject(Fname As String, Optional sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim d As IO.StreamReader
                d = IO.File.OpenText(Fname)

                Dim t As String
                t = ""

                LineBefore = d.ReadLine()
                ' These lines are converted implicitly from String to Decimal, and a non-numeric
                ' line throws, which returns False.
                LStart = d.ReadLine
                LStop = d.ReadLine
                LStep = d.ReadLine

                Dim l, wavelengthLine As String


                ' The fifth line is discarded and the sixth supplies the wavelength through Val.
                l = d.ReadLine
                wavelengthLine = d.ReadLine


                Alpha1 = Val(wavelengthLine)
                Alpha2 = 0
                Ratio = 0

                ' Every line read, including the marker itself, is appended to LineAfter with a
                ' CRLF.
                While t IsNot Nothing AndAlso (t <> Strings.Titles.ScanDataMarker)


                    t = d.ReadLine

                    LineAfter &= t & vbCrLf

                End While

                ' Everything after the marker is read as intensities. Without the marker t stays
                ' Nothing, the split fails and False is returned.
                If t IsNot Nothing Then t = d.ReadToEnd

                If CutStringIntoDecimals(t, YValues) = False Then


                    d.Close()

                    Return False

                End If
                d.Close()



            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    Select Case MsgBox(ex.Message)

                    End Select

                End If
                Return False
            End Try
            Return True
        End Function
    End Structure

End Class
