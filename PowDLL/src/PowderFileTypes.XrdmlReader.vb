' Loads one XRDML scan into this structure: the start, stop and step of the scan positions, the
' intensity array, and the two wavelengths with their ratio. FromFileToObject reads the file
' twice. First a plain line scan finds the measurement date and decides whether the goniometer
' radius may be read. Then an XmlTextReader walks the document and fills the fields. The date,
' goniometer radius and counting time go into shared members of PowderFileTypes, not into this
' structure, so each call overwrites them for every user of the class.
Option Explicit On
Option Strict On

Imports System.Xml

Partial Public Class PowderFileTypes

    Private Partial Structure fileXRDML

        ''' <summary>
        ''' LStart and LStop bound the scan. LStep is always computed from the data rather than read
        ''' from an element.
        ''' </summary>
        Public LStart, LStop, LStep As Decimal
        ''' <summary>
        ''' Y holds one intensity per point, so n values span n-1 steps from LStart to LStop.
        ''' </summary>
        Public Y As Decimal()
        Public Alpha1, Alpha2, Ratio As Single

        ''' <summary>
        ''' Only the first startPosition and first endPosition elements are used. These flags track
        ''' that during one parse and are cleared at its end.
        ''' </summary>
        Dim FoundStartPosition, FoundEndPosition As Boolean


        ''' <summary>
        ''' Reads one file into this structure. The return value is the ShowErr code when an
        ''' intensities or loopPoint list fails to convert or any exception is caught, and
        ''' DontShowErr on success.
        ''' </summary>
        Public Function FromFileToObject(Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = PowderFileTypes.ShowErrors.DontShowErr) As Byte
            ' Stays True unless a line beginning exactly with "<infoMeas " appears before the
            ' "</experiment>" line. Only while it is True is a goniometer element's text taken as
            ' the radius.
            Dim readRadius As Boolean = True

            Try
                Dim FH As IO.StreamReader = IO.File.OpenText(Fname)
                Dim line As String = String.Empty
                ' The first line is read here, so the loop never tests it.
                line = FH.ReadLine()
                Do While Not FH.EndOfStream
                    line = FH.ReadLine()
                    If line.StartsWith("<infoMeas ") Then
                        readRadius = False
                    End If
                    If line.StartsWith("</experiment>") Then
                        Exit Do
                    End If
                    ' Overwriting line on each pass leaves it holding either the "</experiment>"
                    ' line that ended the loop or this marker, when the stream ran out first.
                    line = "<endofblablafile />"
                Loop

                If line <> "<endofblablafile />" Then
                    '   certain data in file includes local date/time information
                    Dim idx As Integer = line.IndexOf("</experiment>")
                    ' Takes the text that follows the 13-character "</experiment>" tag and stops
                    ' two characters before usr="Anonymous". For example, with idx 0 and usr at
                    ' 40, it takes 25 characters, from 13 through 37.
                    Dim fdt As String = line.Substring(idx + 13, line.IndexOf("usr=""Anonymous""", idx + 13) - idx - 15)
                    Try
                        ' Parsing uses the current culture, so the same text may give another
                        ' date, or fail, on a machine with different settings. A failure falls
                        ' back to the current time.
                        PowDLL.PowderFileTypes.FileDateTime = Date.Parse(fdt, Globalization.CultureInfo.CurrentCulture)
                    Catch ex As Exception
                        PowDLL.PowderFileTypes.FileDateTime = Date.Now
                    End Try
                    FH.ReadLine() '   throw this line away
                Else
                    '   default date/time used if no date except last modification of the file
                    PowDLL.PowderFileTypes.FileDateTime = Date.Now
                    FH.ReadLine() '   throw this line away
                End If
                FH.Close()
                Dim XRS As XmlTextReader
                Dim cp As Integer
                ' The file is opened again and parsed as XML from the start. The line scan
                ' above only sets the date and readRadius.
                XRS = New XmlTextReader(Fname)
                ' With no resolver, the reader does not fetch external DTDs or entities.
                XRS.XmlResolver = Nothing
                ' cp is a state code. An element name sets which value the next text node holds,
                ' and the text branch parses that value and resets cp to 0. Unlisted elements
                ' leave cp unchanged, so a pending code carries over to the next text node.
                cp = 0
                While XRS.Read
                    Select Case XRS.NodeType
                        Case XmlNodeType.Element
                            If XRS.Name = "loopPoint" Then
                                cp = 12
                            End If
                            If XRS.Name = "kAlpha1" Then
                                cp = 10
                            End If
                            If XRS.Name = "kAlpha2" Then
                                cp = 20
                            End If
                            If XRS.Name = "ratioKAlpha2KAlpha1" Then
                                cp = 30
                            End If
                            If XRS.Name = "startPosition" And FoundStartPosition = False Then
                                cp = 40
                                FoundStartPosition = True
                            End If
                            If XRS.Name = "endPosition" And FoundEndPosition = False Then
                                cp = 50
                                FoundEndPosition = True
                            End If
                            If XRS.Name = "commonCountingTime" Then
                                cp = 2
                            End If
                            If XRS.Name = "intensities" Or XRS.Name = "counts" Then
                                cp = 11
                            End If
                            If readRadius AndAlso XRS.Name = "goniometer" Then
                                cp = 1
                            End If
                        Case XmlNodeType.Text
                            If cp = 10 Then
                                Alpha1 = Single.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0
                            ElseIf cp = 20 Then
                                Alpha2 = Single.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0
                            ElseIf cp = 30 Then
                                Ratio = Single.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0
                            ElseIf cp = 40 Then
                                LStart = Decimal.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0

                            ElseIf cp = 50 Then
                                LStop = Decimal.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0

                            ElseIf cp = 1 Then
                                DefaultGoniometerRadius = Single.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0
                            ElseIf cp = 2 Then
                                DefaultCommonStepTime = Single.Parse(XRS.ReadString, Globalization.CultureInfo.InvariantCulture)
                                cp = 0
                            ElseIf cp = 11 Then
                                ' CutStringIntoDecimals fills the field Y. A False result returns
                                ' ShowErr at once.
                                If CutStringIntoDecimals(XRS.ReadString, Y) = False Then
                                    FromFileToObject = CByte(ShowErrors.ShowErr)
                                    Exit Function
                                End If
                                cp = 0
                                ' The step is the span divided by the number of gaps, rounded to 8
                                ' places. It uses the LStart and LStop already read, so those
                                ' elements must come before the intensities. For example, 10 to 80
                                ' with 3501 values gives 70/3500 = 0.02. A single value makes the
                                ' divisor 0, and the resulting exception ends in the Catch below.
                                LStep = Decimal.Round(Decimal.Divide(Decimal.Subtract(LStop, LStart), New Decimal(UBound(Y))), 8)

                            ElseIf cp = 12 Then
                                ' The positions go into this local array, not the field Y, so they do not
                                ' overwrite the intensities. At least two values are needed.
                                Dim positions As Decimal()
                                If CutStringIntoDecimals(XRS.ReadString, positions) = False Then
                                    FromFileToObject = CByte(ShowErrors.ShowErr)
                                    Exit Function
                                End If
                                ' The first and last positions give the range, and the first gap
                                ' gives the step. For example, 5, 5.02, …, 90 gives a step of
                                ' 0.02. A shorter list throws an IndexOutOfRangeException, which
                                ' the Catch handles.
                                LStart = positions(0)
                                LStop = positions(UBound(positions))
                                LStep = Decimal.Subtract(positions(1), positions(0))
                                cp = 0
                            End If
                    End Select
                End While
                XRS.Close()
                ' Clearing the flags lets a later call on this structure take the first positions
                ' of its own file.
                FoundStartPosition = False
                FoundEndPosition = False


            Catch ex As Exception
                ' The message box appears only when the caller passes ShowErr. In every case the
                ' exception becomes the ShowErr return code.
                If sh = ShowErrors.ShowErr Then
                    Dim b As MsgBoxResult = MsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
                End If
                Return CByte(ShowErrors.ShowErr)
            End Try


            FromFileToObject = CByte(ShowErrors.DontShowErr)
        End Function

    End Structure

End Class
