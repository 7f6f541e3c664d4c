' Recognises several binary scan-file layouts by the characters at the start of the file and loads
' each one into the structure's fields: the axis start, stop and step (LStart, LStop, LStep),
' Alpha1, Alpha2, Ratio and the intensity array YValues. FromFileToObject opens one BinaryReader,
' reads the identifier and passes control to the first matching branch. That branch walks the
' header by skipping fixed-size blocks or by searching for marker bytes, then joins the
' intensities into text that CutStringIntoDecimals turns into YValues. Files with several scans
' have each scan parsed into YValues in turn and written beside the source as a text file of axis
' and intensity pairs, so the fields end up holding the last scan. The fields suppressMsg and
' ScintagOrVMS, kept outside the method, decide whether message boxes appear, and the returned
' byte depends on the exit point taken.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Singletons

Partial Public Class PowderFileTypes


    ' Did the authors of Powder really have it in for poor MS-DOS?
    ' Every file for fileRaw seems to have its own bastardized format!

    Partial Private Structure fileRAW
        ''' <summary>
        ''' Compares the leading identifier of the file with a sequence of signatures, and reads the
        ''' header and intensities of the matching layout. Values are joined into text with a
        ''' separator and handed to CutStringIntoDecimals. A True result jumps to Bye and the shared final
        ''' code, while False returns the branch's own code. Any exception is caught and returned as
        ''' a code, never rethrown.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' Used only by the multi-scan part of the marker-search layout, where it keeps the
            ' position each scan's first search started from.
            Dim lastOffset As Integer
            ' Counts suspect values in the single-scan part of the marker-search layout. As a
            ' local it starts at zero on each call, and it only grows.
            Dim badValueCount As Integer
            ' Receives the output of TryParseExact. Only the Boolean result is tested, because the
            ' chosen text is parsed again by ParseExact.
            Dim parsedDate As Date
            ' Receives blocks that are read only to move the stream forward. ReadBytes advances
            ' the position by the count, or by less at the end of the stream, and its contents are
            ' never looked at.
            Dim junk As Byte()
            ' LastScan and Reread32Bit start from fixed values. They are changed only by the
            ' multi-scan branch that uses scanSteps.
            Dim LastScan As Integer = NumericBlobReader.ReadInt32(24948)
            Dim Reread32Bit As Boolean = NumericBlobReader.ReadInt32(24952) <> 0

            ' The file open and every read sit inside the Try, so a missing file, a short file
            ' (EndOfStreamException from ReadInt16, ReadSingle and the like) or a bad index all
            ' end in the Catch and return its code instead of throwing.
            Try
                'Open the file Fname as a FileStream and read
                Dim fr As FileStream = File.Open(Fname, CType(NumericBlobReader.ReadInt32(24956), FileMode), FileAccess.Read)
                ' With no encoding given, the BinaryReader decodes characters as UTF-8. ReadChar
                ' and ReadChars therefore take one byte per char only for bytes below 0x80, and
                ' the searches below that step the position back by fixed counts after reading
                ' chars depend on that.
                Dim br As BinaryReader = New BinaryReader(fr)

                'Read the ID string and convert to string
                Dim idChars As Char() = br.ReadChars(NumericBlobReader.ReadInt32(24960))
                Dim idText As String = New String(idChars)

                ' String.Compare's third argument is ignoreCase, taken from a fixed flag, and a
                ' result of zero means equal. Branches are tried top to bottom and the first match
                ' wins, so a new layout has to be tested before the inequality test further down,
                ' which takes any identifier not matched by then.
                If String.Compare(New String(idChars), StringBlobReader.ReadString(20301), NumericBlobReader.ReadInt32(24964) <> 0) = 0 Then
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(24968))
                    ' Two Int16 header fields: oem sizes a later skip, so the header length varies
                    ' from file to file, and dl gives the number of points.
                    Dim oem As Short = br.ReadInt16
                    Dim dl As Short = br.ReadInt16
                    br.ReadBytes(NumericBlobReader.ReadInt32(24972))
                    ' In this layout the step comes before the start. Both are Singles widened to
                    ' Decimal, so they carry only Single precision.
                    LStep = CDec(br.ReadSingle)
                    LStart = CDec(br.ReadSingle)
                    ' LStop is not in the file but derived from the count. For example, when dl
                    ' less the fixed offset is 500, LStep is 0.02 and LStart is 10, LStop is 500 ×
                    ' 0.02 + 10 = 20.
                    LStop = (dl - NumericBlobReader.ReadInt32(24976)) * LStep + LStart
                    ' This layout stores no Alpha1, Alpha2 or Ratio, so all three are set from
                    ' fixed values.
                    Alpha1 = NumericBlobReader.ReadSingle(24980)
                    Alpha2 = NumericBlobReader.ReadSingle(24984)
                    Ratio = NumericBlobReader.ReadSingle(24988)
                    ' The skip is two fixed amounts plus the oem value from the file, less a third
                    ' fixed amount, so a larger oem pushes the data start further out.
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(24992) + oem + NumericBlobReader.ReadInt32(24996) - NumericBlobReader.ReadInt32(25000))
                    Dim dt As New StringBuilder("")
                    ' Reads one Single per iteration, with the bounds set by the count dl and
                    ' fixed offsets. Each value is converted with the current culture's default
                    ' ToString and followed by the fixed separator text.
                    For i As Integer = NumericBlobReader.ReadInt32(25008) To dl - NumericBlobReader.ReadInt32(25004) Step NumericBlobReader.ReadInt32(25012)
                        dt.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                    Next i
                    If CutStringIntoDecimals(dt.ToString, YValues) Then GoTo Bye
                    ' Closing the BinaryReader also closes the FileStream it wraps. This branch's
                    ' own code is returned only when CutStringIntoDecimals reports failure.
                    br.Close()
                    Return CByte(NumericBlobReader.ReadInt32(25016))

                ElseIf String.Compare(idText, StringBlobReader.ReadString(20310), NumericBlobReader.ReadInt32(25020) <> 0) = 0 Then
                    br.ReadBytes(NumericBlobReader.ReadInt32(25024))
                    ' This layout stores start, stop and step as Int32 values, and each is divided
                    ' by a fixed Double scale to get the real value.
                    LStart = CDec(br.ReadInt32 / NumericBlobReader.ReadDouble(25028))
                    ' LstartTest is a Single copy of LStart that the read loop advances. It is a
                    ' field rather than a local, so every branch that uses it first resets it from
                    ' LStart.
                    LstartTest = CSng(LStart)
                    LStop = CDec(br.ReadInt32 / NumericBlobReader.ReadDouble(25036))
                    LStep = CDec(br.ReadInt32 / NumericBlobReader.ReadDouble(25044))
                    ' Point count from the range, rounded by CInt to the nearest integer. For
                    ' example, LStart 10, LStop 20 and LStep 0.05 give 10 / 0.05 + 1 = 201.
                    Dim NPoints As Integer = CInt((LStop - LStart) / LStep + 1)
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25052))
                    Dim Data As New StringBuilder("")
                    For k As Integer = NumericBlobReader.ReadInt32(25056) To NPoints Step NumericBlobReader.ReadInt32(25060)
                        ' The copy is advanced before the test, so a value is read only while
                        ' LStart plus the steps taken so far, this one included, stays within
                        ' LStop in Single precision. With LStart 10, LStep 0.5 and LStop 11, at
                        ' most two values are read, whatever the loop bounds.
                        LstartTest = LstartTest + CSng(LStep)
                        If LstartTest > CSng(LStop) Then Exit For
                        ' Intensities in this layout are Int32 counts, appended as integer text.
                        Data.Append(br.ReadInt32.ToString & StringBlobReader.ReadString(1802))
                    Next k
                    If CutStringIntoDecimals(Data.ToString, YValues) Then GoTo Bye
                    br.Close()
                    Return CByte(NumericBlobReader.ReadInt32(25064))

                ElseIf String.Compare(idText, StringBlobReader.ReadString(20319), NumericBlobReader.ReadInt32(25068) <> 0) = 0 Then
                    ' scanSteps is sized by a fixed count. An index beyond it during the loop throws
                    ' IndexOutOfRangeException, and the Catch returns the error code.
                    Dim stepCount As Short = CShort(NumericBlobReader.ReadInt32(25072))
                    ' The bound is the fixed count less one, so the fixed value is the array's
                    ' length.
                    Dim scanSteps(NumericBlobReader.ReadInt32(25076) - 1) As Short
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25080))
                    ' Here Alpha1 and Alpha2 come from the file as Singles, not from fixed values.
                    Alpha1 = br.ReadSingle
                    Alpha2 = br.ReadSingle
                    br.ReadBytes(NumericBlobReader.ReadInt32(25084))
                    Dim i As Integer = NumericBlobReader.ReadInt32(25088)
                    i = NumericBlobReader.ReadInt32(25092)
                    ' The body runs at least once. Each pass reads an Int16 step count, and the
                    ' test that follows stops before storing it when it equals the fixed
                    ' terminator or when i has passed a fixed limit, so the terminator is consumed
                    ' but never stored.
                    Do
                        stepCount = br.ReadInt16
                        If stepCount = NumericBlobReader.ReadInt32(25096) Or i > NumericBlobReader.ReadInt32(25100) Then Exit Do
                        LastScan = LastScan + NumericBlobReader.ReadInt32(25104)
                        ' LastScan starts at the value set at the top and advances once per entry
                        ' stored. After the loop it is the last filled index of scanSteps, and it bounds
                        ' the scan export loop below.
                        scanSteps(LastScan) = stepCount
                        ' i counts the table entries read. It later sizes the skip after the table
                        ' and decides between the one-block and per-scan paths.
                        i = i + NumericBlobReader.ReadInt32(25108)
                    Loop While i <= NumericBlobReader.ReadInt32(25112)
                    ' Adjusts one table entry: when it equals another entry plus a fixed amount,
                    ' it is set equal to that other entry.
                    If scanSteps(NumericBlobReader.ReadInt32(25116)) = scanSteps(NumericBlobReader.ReadInt32(25120)) + NumericBlobReader.ReadInt32(25124) Then
                        scanSteps(NumericBlobReader.ReadInt32(25128)) = scanSteps(NumericBlobReader.ReadInt32(25132))
                    End If
                    ' The skip is a fixed total less i times a fixed entry size. The more entries
                    ' the loop read, the less is skipped, so the data header is reached at the
                    ' same offset however long the table was.
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25136) - i * NumericBlobReader.ReadInt32(25140))
                    ' When i equals the fixed value, one data block is read and the method returns
                    ' or jumps to Bye. Any other count continues to the message and the per-scan
                    ' export further down.
                    If i = NumericBlobReader.ReadInt32(25144) Then
                        LStart = CDec(br.ReadSingle)
                        ' A zero start means this slot was not used. The reader moves on by a
                        ' fixed amount and reads the start again, and it does this one more time
                        ' if that is zero as well.
                        If LStart = 0 Then
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(25148))
                            LStart = CDec(br.ReadSingle)
                            If LStart = 0 Then
                                br.ReadBytes(NumericBlobReader.ReadInt32(25152))
                                LStart = CDec(br.ReadSingle)
                            End If
                        End If
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25156))
                        LStop = CDec(br.ReadSingle)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25160))
                        LStep = CDec(br.ReadSingle)
                        ' Same count rule as before: the range divided by the step, plus one,
                        ' rounded by CInt.
                        Dim iTotalNoOfSteps As Integer = CInt((LStop - LStart) / LStep + 1)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25164))
                        ' The position of the first value is kept so that the whole block can be
                        ' read again at a different width if the 16-bit reading turns out to be
                        ' wrong.
                        Dim DataStart As Long = fr.Position
                        Dim BadCount As Short = CShort(NumericBlobReader.ReadInt32(25168))
                        Dim PointData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(25172) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(25204)
                            ' Right takes the last few characters of all the text built so far,
                            ' separator included. When they equal the fixed marker text, the value
                            ' just read counts as suspect.
                            PointData.Append(br.ReadInt16.ToString & StringBlobReader.ReadString(1802))
                            If String.Compare(Right(PointData.ToString, NumericBlobReader.ReadInt32(25176)), StringBlobReader.ReadString(20328), NumericBlobReader.ReadInt32(25180) <> 0) = 0 Then
                                BadCount = CShort(BadCount + NumericBlobReader.ReadInt32(25184))
                                ' Once the suspect count passes the fixed limit, the 16-bit
                                ' reading is abandoned: the stream goes back to the first value
                                ' and every point is read again as Int32.
                                If BadCount > NumericBlobReader.ReadInt32(25188) Then
                                    fr.Position = DataStart
                                    ' Remove is given the builder's whole Length as its count, so
                                    ' it works only from index zero and empties the text before
                                    ' the reread. Any other start would throw, and the Catch would
                                    ' return its code.
                                    PointData.Remove(NumericBlobReader.ReadInt32(25192), PointData.Length)
                                    For jCount As Integer = NumericBlobReader.ReadInt32(25196) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(25200)
                                        PointData.Append(br.ReadInt32.ToString & StringBlobReader.ReadString(1802))
                                    Next jCount
                                    ' Leaves the 16-bit loop, so the Int32 values read just above
                                    ' are the only ones in the text.
                                    Exit For
                                End If
                            End If
                        Next iCount
                        If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(25208))
                    End If

                    ' The message is shown only when suppressMsg is False. The timer is created
                    ' and started just before the modal MsgBox and stopped and disposed after it,
                    ' so the tmTick handler runs only while the box is open.
                    If Not suppressMsg Then
                        Dim msgTimer As New System.Windows.Forms.Timer
                        ' The text is the file name followed by fixed texts around i less a fixed
                        ' amount, the number of entries the table loop counted.
                        Dim MessageText As String = Path.GetFileName(Fname) & StringBlobReader.ReadString(3691) & (i - NumericBlobReader.ReadInt32(25212)) & StringBlobReader.ReadString(20335)
                        Dim msgboxtitle As String
                        Dim msgStyle As MsgBoxStyle = CType(NumericBlobReader.ReadInt32(25216), MsgBoxStyle)
                        msgboxtitle = StringBlobReader.ReadString(20765)
                        msgTimer.Interval = NumericBlobReader.ReadInt32(25220)
                        AddHandler msgTimer.Tick, AddressOf tmTick
                        msgTimer.Start()
                        Dim answer As MsgBoxResult = MsgBox(MessageText, msgStyle, msgboxtitle)
                        msgTimer.Stop()
                        msgTimer.Dispose()
                    End If

                    ' Skips from the end of the table block to the first scan's header.
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25224))
                    ' LastScan is the last scanSteps index filled, so it bounds the number of scans
                    ' exported.
                    For scan As Integer = NumericBlobReader.ReadInt32(25228) To LastScan Step NumericBlobReader.ReadInt32(25368)
                        ' Each scan's header is laid out like the one-block case, except that a
                        ' zero start gets only one fallback read.
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25232))
                        LStart = CDec(br.ReadSingle)
                        If LStart = 0 Then
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(25236))
                            LStart = CDec(br.ReadSingle)
                        End If
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25240))
                        LStop = CDec(br.ReadSingle)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25244))
                        LStep = CDec(br.ReadSingle)
                        ' Rounded point count for this scan, used both to read values and to work
                        ' out the skip at the end of the scan.
                        Dim NumSteps As Integer = CInt((LStop - LStart) / LStep + 1)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25248))
                        ' Start of this scan's values, kept for the 32-bit reread in the same way
                        ' as the one-block case.
                        Dim ScanStart As Long = fr.Position
                        Dim BadValues As Short = CShort(NumericBlobReader.ReadInt32(25252))
                        Dim ScanData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(25256) To NumSteps Step NumericBlobReader.ReadInt32(25292)
                            ScanData.Append(br.ReadInt16.ToString & StringBlobReader.ReadString(1802))
                            ' The same suspect-value test on the end of the accumulated text, with
                            ' its own counter that restarts at the fixed value for each scan.
                            If String.Compare(Right(ScanData.ToString, NumericBlobReader.ReadInt32(25260)), StringBlobReader.ReadString(20328), NumericBlobReader.ReadInt32(25264) <> 0) = 0 Then
                                BadValues = CShort(BadValues + NumericBlobReader.ReadInt32(25268))
                                If BadValues > NumericBlobReader.ReadInt32(25272) Then
                                    ' Reread32Bit is reused here as a per-scan flag meaning "this
                                    ' scan was reread as 32-bit". It selects the other skip
                                    ' formula below and is reset after that skip.
                                    Reread32Bit = NumericBlobReader.ReadInt32(25276) <> 0
                                    fr.Position = ScanStart
                                    ScanData.Remove(NumericBlobReader.ReadInt32(25280), ScanData.Length)
                                    For jCount As Integer = NumericBlobReader.ReadInt32(25284) To NumSteps Step NumericBlobReader.ReadInt32(25288)
                                        ScanData.Append(br.ReadInt32.ToString & StringBlobReader.ReadString(1802))
                                    Next jCount
                                    Exit For
                                End If
                            End If
                        Next iCount
                        ' A scan that fails to parse ends the method with this code. The files
                        ' already written for earlier scans stay on disk.
                        If Not CutStringIntoDecimals(ScanData.ToString, YValues) Then
                            br.Close()
                            Return CByte(NumericBlobReader.ReadInt32(25296))
                        End If
                        ' The output path is the source directory, then fixed texts around the
                        ' file name without its extension and the scan index plus a fixed offset.
                        ' StreamWriter with only a path overwrites an existing file, and Using
                        ' flushes and closes it even if a write throws.
                        Using sw As StreamWriter = New StreamWriter(Path.GetDirectoryName(Fname) & StringBlobReader.ReadString(888) & Path.GetFileNameWithoutExtension(Fname) & StringBlobReader.ReadString(4312) & (scan + NumericBlobReader.ReadInt32(25300)).ToString & StringBlobReader.ReadString(4327))
                            ' The axis value starts at LStart and grows by exactly LStep per line
                            ' in Decimal arithmetic. For example, LStart 10 and LStep 0.02 give
                            ' 10, 10.02, 10.04 and so on, each formatted with a fixed format and
                            ' followed by the separator and the formatted intensity.
                            Dim TwoTheta As Decimal = LStart
                            For k As Integer = NumericBlobReader.ReadInt32(25336) To YValues.GetUpperBound(NumericBlobReader.ReadInt32(25332)) Step NumericBlobReader.ReadInt32(25340)
                                sw.WriteLine(TwoTheta.ToString(StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(1802) & YValues(k).ToString(StringBlobReader.ReadString(4349)))
                                TwoTheta = TwoTheta + LStep
                            Next k
                        End Using
                        If Not Reread32Bit Then
                            ' Each scanSteps entry is compared with the steps actually read, and the
                            ' rest of that scan's block is skipped. The two formulas differ
                            ' because the byte width of a value changes with the flag set above.
                            junk = br.ReadBytes((scanSteps(scan) - NumSteps) * NumericBlobReader.ReadInt32(25344))
                        Else
                            ' The 32-bit skip multiplies the leftover steps by one fixed width,
                            ' subtracts the steps read times another, and divides by a fixed
                            ' Double. CInt then rounds the result to a whole byte count.
                            junk = br.ReadBytes(CInt(((scanSteps(scan) - NumSteps) * NumericBlobReader.ReadInt32(25348) - NumSteps * NumericBlobReader.ReadInt32(25352)) / NumericBlobReader.ReadDouble(25356)))
                            ' Resets the flag so that the next scan starts assuming 16-bit values
                            ' again.
                            Reread32Bit = NumericBlobReader.ReadInt32(25364) <> 0
                        End If
                    Next scan

                ElseIf String.Compare(idText, StringBlobReader.ReadString(20818), NumericBlobReader.ReadInt32(25372) <> 0) = 0 Then
                    ' This layout keeps Alpha1 and Alpha2 as Singles near the start, then the
                    ' start and step, then an Int16 point count.
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25376))
                    Alpha1 = br.ReadSingle
                    Alpha2 = br.ReadSingle
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25380))
                    LStart = CDec(br.ReadSingle)
                    LStep = CDec(br.ReadSingle)
                    Dim NumPoints As Integer = br.ReadInt16
                    ' LStop is derived as in the first layout: the count less a fixed offset,
                    ' times the step, plus the start.
                    LStop = (NumPoints - NumericBlobReader.ReadInt32(25384)) * LStep + LStart
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25388))
                    Dim PointData As New StringBuilder("")
                    For k As Integer = NumericBlobReader.ReadInt32(25392) To NumPoints Step NumericBlobReader.ReadInt32(25396)
                        PointData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                    Next k
                    If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                    br.Close()
                    Return CByte(NumericBlobReader.ReadInt32(25400))

                ElseIf String.Compare(Mid(idText, NumericBlobReader.ReadInt32(25404)), StringBlobReader.ReadString(20827), NumericBlobReader.ReadInt32(25408) <> 0) = 0 Then
                    ' A single byte right after the identifier picks the sub-layout. A value
                    ' matching neither test below reads nothing more and goes straight on to Bye.
                    Dim subLayout As Byte = br.ReadByte
                    If subLayout = NumericBlobReader.ReadInt32(25412) Then
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25416))
                        ' Alpha1 and Alpha2 are Doubles in the file, narrowed to Single.
                        Alpha1 = CSng(br.ReadDouble)
                        Alpha2 = CSng(br.ReadDouble)
                        ' Walks the stream one char at a time looking for a marker char. On a hit
                        ' it steps back a fixed amount and compares a fixed-length text with a
                        ' fixed signature. If there is no match it continues from where that read
                        ' ended, and if the end of the file is reached the later reads throw into
                        ' the Catch.
                        While fr.Position <> fr.Length
                            If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25420) Then
                                fr.Position = fr.Position - NumericBlobReader.ReadInt32(25424)
                                If String.Compare(New String(br.ReadChars(NumericBlobReader.ReadInt32(25428))), StringBlobReader.ReadString(20832), NumericBlobReader.ReadInt32(25432) <> 0) = 0 Then
                                    Exit While
                                End If
                            End If
                        End While
                        ' Skips from the end of the matched signature to the start, stop and step
                        ' Singles.
                        br.ReadBytes(NumericBlobReader.ReadInt32(25436))
                        LStart = CDec(br.ReadSingle)
                        LstartTest = CSng(LStart)
                        LStop = CDec(br.ReadSingle)
                        LStep = CDec(br.ReadSingle)
                        ' Count from the range: LStart 5, LStop 6 and LStep 0.01 give 100 + 1 =
                        ' 101 points.
                        Dim iTotalNoOfSteps As Integer = CInt((LStop - LStart) / LStep + 1)
                        ' A second marker search of the same kind. On a match, a fixed block is
                        ' skipped so that the stream rests on the first intensity.
                        While fr.Position <> fr.Length
                            If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25440) Then
                                fr.Position = fr.Position - NumericBlobReader.ReadInt32(25444)
                                If String.Compare(New String(br.ReadChars(NumericBlobReader.ReadInt32(25448))), StringBlobReader.ReadString(20837), NumericBlobReader.ReadInt32(25452) <> 0) = 0 Then
                                    br.ReadBytes(NumericBlobReader.ReadInt32(25456))
                                    Exit While
                                End If
                            End If
                        End While
                        Dim PointData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(25460) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(25464)
                            ' The same Single-precision cap as before, so fewer values than
                            ' iTotalNoOfSteps may be read.
                            LstartTest = LstartTest + CSng(LStep)
                            If LstartTest > CSng(LStop) Then Exit For
                            PointData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                        Next iCount
                        If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(25468))
                    ElseIf subLayout >= NumericBlobReader.ReadInt32(25472) AndAlso subLayout <= NumericBlobReader.ReadInt32(25476) Then
                        br.ReadBytes(NumericBlobReader.ReadInt32(25480))
                        Alpha1 = CSng(br.ReadDouble)
                        Alpha2 = CSng(br.ReadDouble)
                        br.ReadBytes(NumericBlobReader.ReadInt32(25484))
                        LStart = CDec(br.ReadSingle)
                        LstartTest = CSng(LStart)
                        LStop = CDec(br.ReadSingle)
                        LStep = CDec(br.ReadSingle)
                        ' Count from the range, rounded by CInt.
                        Dim iTotalNoOfSteps As Integer = CInt((LStop - LStart) / LStep + 1)
                        br.ReadBytes(NumericBlobReader.ReadInt32(25488))
                        Dim PointData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(25492) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(25496)
                            LstartTest = LstartTest + CSng(LStep)
                            If LstartTest > CSng(LStop) Then Exit For
                            PointData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                        Next iCount
                        If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(25500))
                    End If

                ElseIf String.Compare(idText, StringBlobReader.ReadString(20842), NumericBlobReader.ReadInt32(25504) <> 0) = 0 Then
                    ' In this layout the point count is an Int32 read immediately after the
                    ' identifier, and the step comes before the start.
                    Dim NumPoints As Integer = br.ReadInt32
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25508))
                    LStep = CDec(br.ReadSingle)
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25512))
                    LStart = CDec(br.ReadSingle)
                    ' LStop is again the count less a fixed offset, times the step, plus the
                    ' start.
                    LStop = (NumPoints - NumericBlobReader.ReadInt32(25516)) * LStep + LStart
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25520))
                    Alpha1 = br.ReadSingle
                    Alpha2 = br.ReadSingle
                    ' Skips from Alpha2 to the first Single intensity.
                    br.ReadBytes(NumericBlobReader.ReadInt32(25524))
                    Dim PointData As New StringBuilder("")
                    For k As Integer = NumericBlobReader.ReadInt32(25528) To NumPoints Step NumericBlobReader.ReadInt32(25532)
                        PointData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                    Next k
                    If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                    br.Close()
                    Return CByte(NumericBlobReader.ReadInt32(25536))

                ElseIf String.Compare(idText, StringBlobReader.ReadString(20851), NumericBlobReader.ReadInt32(25540) <> 0) = 0 Then
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(25544))
                    ' The scan count is the code of one char, read through the UTF-8 decoder. When
                    ' it equals the fixed value, the single-scan else part runs; any other count
                    ' goes to the per-scan export.
                    Dim NumScans As Short = Convert.ToInt16(br.ReadChar)
                    If NumScans <> NumericBlobReader.ReadInt32(25548) Then
                        If Not suppressMsg Then
                            Dim msgTimer As New System.Windows.Forms.Timer
                            Dim MessageText As String = Path.GetFileName(Fname) & StringBlobReader.ReadString(3691) & NumScans & StringBlobReader.ReadString(20860)
                            Dim msgboxtitle As String
                            Dim msgStyle As MsgBoxStyle = CType(NumericBlobReader.ReadInt32(25552), MsgBoxStyle)
                            msgboxtitle = StringBlobReader.ReadString(21300)
                            msgTimer.Interval = NumericBlobReader.ReadInt32(25556)
                            AddHandler msgTimer.Tick, AddressOf tmTick
                            msgTimer.Start()
                            Dim answer As MsgBoxResult = MsgBox(MessageText, msgStyle, msgboxtitle)
                            msgTimer.Stop()
                            msgTimer.Dispose()
                        End If
                        ' Moves forward to the first occurrence of a fixed marker char and skips a
                        ' fixed block after it, which lands on the Alpha1, Alpha2 and Ratio
                        ' Doubles.
                        While fr.Position <> fr.Length
                            If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25560) Then
                                junk = br.ReadBytes(NumericBlobReader.ReadInt32(25564))
                                Exit While
                            End If
                        End While
                        ' Found starts from a fixed flag and is set only by a successful marker
                        ' search.
                        Dim Found As Boolean = NumericBlobReader.ReadInt32(25568) <> 0
                        Alpha1 = CSng(br.ReadDouble)
                        Alpha2 = CSng(br.ReadDouble)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25572))
                        Ratio = CSng(br.ReadDouble)
                        ' Scans are numbered from a fixed start up to NumScans, and that number
                        ' also goes into each output file's name.
                        For scan As Integer = NumericBlobReader.ReadInt32(25576) To NumScans Step NumericBlobReader.ReadInt32(25736)
                            ' Each scan searches afresh: Found takes its starting value again, and
                            ' the fallback searches restart from lastOffset, where this search starts.
                            Found = NumericBlobReader.ReadInt32(25568) <> 0
                            lastOffset = CInt(fr.Position)
                            ' First search: find a marker char, step back a fixed amount and
                            ' compare an Int32 with a fixed tag. On a miss it steps back again so
                            ' that the scan goes on from a fixed point relative to the marker char
                            ' instead of skipping past the bytes the Int32 read consumed.
                            While fr.Position <> fr.Length
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25580) Then
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25584)
                                    If br.ReadInt32 = NumericBlobReader.ReadInt32(25588) Then
                                        Found = NumericBlobReader.ReadInt32(25592) <> 0
                                        Exit While
                                    End If
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25596)
                                End If
                            End While
                            ' The fallback searches run only if the previous ones failed. Each
                            ' restarts from lastOffset and uses its own marker char and tag, so
                            ' the first pair found in this order decides where the scan header is.
                            If Not Found Then
                                fr.Position = lastOffset
                                While fr.Position <> fr.Length
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25600) Then
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25604)
                                        If br.ReadInt32 = NumericBlobReader.ReadInt32(25608) Then
                                            Found = NumericBlobReader.ReadInt32(25612) <> 0
                                            Exit While
                                        End If
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25616)
                                    End If
                                End While
                            End If
                            If Not Found Then
                                fr.Position = lastOffset
                                While fr.Position <> fr.Length
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25620) Then
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25624)
                                        If br.ReadInt32 = NumericBlobReader.ReadInt32(25628) Then
                                            Found = True
                                            Exit While
                                        End If
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25632)
                                    End If
                                End While
                            End If
                            ' The last fallback needs two given chars in a row, and it stops a
                            ' fixed distance before the end so that the Int32 read after it still
                            ' has bytes to read.
                            If Not Found Then
                                fr.Position = lastOffset
                                While fr.Position <> fr.Length - NumericBlobReader.ReadInt32(25660)
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25636) Then
                                        If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25640) Then
                                            fr.Position = fr.Position - NumericBlobReader.ReadInt32(25644)
                                            If br.ReadInt32 = NumericBlobReader.ReadInt32(25648) Then
                                                Found = NumericBlobReader.ReadInt32(25652) <> 0
                                                Exit While
                                            End If
                                            fr.Position = fr.Position - NumericBlobReader.ReadInt32(25656)
                                        End If
                                    End If
                                End While
                            End If
                            ' After a match, the point count lies a fixed distance back from where
                            ' the search stopped.
                            fr.Position = fr.Position - NumericBlobReader.ReadInt32(25664)
                            Dim NumPoints As Integer = br.ReadInt32
                            br.ReadBytes(NumericBlobReader.ReadInt32(25668))
                            ' Start and step are Doubles in this layout. LStop is derived from the
                            ' count as in the other layouts.
                            LStart = CDec(br.ReadDouble)
                            LStep = CDec(br.ReadDouble)
                            LStop = (NumPoints - NumericBlobReader.ReadInt32(25672)) * LStep + LStart
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(25676))
                            ' A length from the file gives the size of a block that is skipped
                            ' before the values. A negative value makes ReadBytes throw, and the
                            ' Catch returns its code.
                            Dim SkipLen As Long = br.ReadInt32
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(25680))
                            br.ReadBytes(CInt(SkipLen))
                            Dim ScanData As New StringBuilder("")
                            For iCount As Integer = NumericBlobReader.ReadInt32(25684) To NumPoints Step NumericBlobReader.ReadInt32(25688)
                                ScanData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                            Next iCount
                            If Not CutStringIntoDecimals(ScanData.ToString, YValues) Then
                                br.Close()
                                Return CByte(NumericBlobReader.ReadInt32(25692))
                            End If
                            ' The file name uses the scan number itself, with no added offset,
                            ' unlike the table-driven layout.
                            Using sw As StreamWriter = New StreamWriter(Path.GetDirectoryName(Fname) & StringBlobReader.ReadString(888) & Path.GetFileNameWithoutExtension(Fname) & StringBlobReader.ReadString(4312) & scan.ToString & StringBlobReader.ReadString(4327))
                                Dim TwoTheta As Decimal = LStart
                                For k As Integer = NumericBlobReader.ReadInt32(25728) To YValues.GetUpperBound(NumericBlobReader.ReadInt32(25724)) Step NumericBlobReader.ReadInt32(25732)
                                    sw.WriteLine(TwoTheta.ToString(StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(1802) & YValues(k).ToString(StringBlobReader.ReadString(4349)))
                                    TwoTheta = TwoTheta + LStep
                                Next k
                            End Using
                        Next scan
                    Else
                        ' Single-scan case: the same marker skip to the Alpha1, Alpha2 and Ratio
                        ' Doubles as the multi-scan part.
                        While fr.Position <> fr.Length
                            If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25740) Then
                                junk = br.ReadBytes(NumericBlobReader.ReadInt32(25744))
                                Exit While
                            End If
                        End While
                        Dim Found As Boolean = NumericBlobReader.ReadInt32(25748) <> 0
                        Alpha1 = CSng(br.ReadDouble)
                        Alpha2 = CSng(br.ReadDouble)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25752))
                        Ratio = CSng(br.ReadDouble)
                        ' The same chain of tag searches as the multi-scan part. Here the first
                        ' search runs from the current position and each fallback restarts at a
                        ' fixed absolute position, and every search stops a fixed distance before
                        ' the end.
                        While fr.Position <> fr.Length - NumericBlobReader.ReadInt32(25776)
                            If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25756) Then
                                fr.Position = fr.Position - NumericBlobReader.ReadInt32(25760)
                                If br.ReadInt32 = NumericBlobReader.ReadInt32(25764) Then
                                    Found = NumericBlobReader.ReadInt32(25768) <> 0
                                    Exit While
                                End If
                                fr.Position = fr.Position - NumericBlobReader.ReadInt32(25772)
                            End If
                        End While
                        If Not Found Then
                            fr.Position = NumericBlobReader.ReadInt32(25780)
                            While fr.Position <> fr.Length - NumericBlobReader.ReadInt32(25804)
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25784) Then
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25788)
                                    If br.ReadInt32 = NumericBlobReader.ReadInt32(25792) Then
                                        Found = NumericBlobReader.ReadInt32(25796) <> 0
                                        Exit While
                                    End If
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25800)
                                End If
                            End While
                        End If
                        If Not Found Then
                            fr.Position = NumericBlobReader.ReadInt32(25808)
                            While fr.Position <> fr.Length - NumericBlobReader.ReadInt32(25832)
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25812) Then
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25816)
                                    If br.ReadInt32 = NumericBlobReader.ReadInt32(25820) Then
                                        Found = NumericBlobReader.ReadInt32(25824) <> 0
                                        Exit While
                                    End If
                                    fr.Position = fr.Position - NumericBlobReader.ReadInt32(25828)
                                End If
                            End While
                        End If
                        If Not Found Then
                            fr.Position = NumericBlobReader.ReadInt32(25836)
                            While fr.Position <> fr.Length - NumericBlobReader.ReadInt32(25864)
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25840) Then
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(25844) Then
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25848)
                                        If br.ReadInt32 = NumericBlobReader.ReadInt32(25852) Then
                                            Found = NumericBlobReader.ReadInt32(25856) <> 0
                                            Exit While
                                        End If
                                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25860)
                                    End If
                                End If
                            End While
                        End If
                        ' As in the multi-scan part, the count is read from a fixed distance back
                        ' from the match, followed by the start and step Doubles and the
                        ' length-prefixed block to skip.
                        fr.Position = fr.Position - NumericBlobReader.ReadInt32(25868)
                        Dim NumPoints As Integer = br.ReadInt32
                        br.ReadBytes(NumericBlobReader.ReadInt32(25872))
                        LStart = CDec(br.ReadDouble)
                        LStep = CDec(br.ReadDouble)
                        LStop = (NumPoints - NumericBlobReader.ReadInt32(25876)) * LStep + LStart
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25880))
                        Dim SkipLen As Long = br.ReadInt32
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(25884))
                        junk = br.ReadBytes(CInt(SkipLen))
                        ' Start of the values, kept so that they can be read again with a wider
                        ' stride when too many look wrong.
                        Dim DataStart As Integer = CInt(fr.Position)
                        Dim ScanData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(25888) To NumPoints Step NumericBlobReader.ReadInt32(25936)
                            Dim Value As Single = br.ReadSingle
                            ScanData.Append(Value.ToString & StringBlobReader.ReadString(1802))
                            ' A value is counted as suspect when it is below a fixed threshold and
                            ' its equality test against a fixed Single gives the fixed outcome.
                            ' Otherwise the tail of the text is checked for either of two fixed
                            ' prefixes, and Val of that tail above a fixed limit also counts as
                            ' suspect.
                            If Value < NumericBlobReader.ReadDouble(25892) And If(Value = NumericBlobReader.ReadSingle(25900), 1, 0) = NumericBlobReader.ReadInt32(25904) Then
                                badValueCount = badValueCount + NumericBlobReader.ReadInt32(25908)
                            ElseIf Right(ScanData.ToString, NumericBlobReader.ReadInt32(25912)).StartsWith(StringBlobReader.ReadString(21343)) Or Right(ScanData.ToString, NumericBlobReader.ReadInt32(25916)).StartsWith(StringBlobReader.ReadString(21346)) Then
                                If Val(Right(ScanData.ToString, NumericBlobReader.ReadInt32(25920))) > NumericBlobReader.ReadInt32(25924) Then
                                    badValueCount = badValueCount + NumericBlobReader.ReadInt32(25928)
                                End If
                            End If
                            ' Once the count passes the fixed limit, reading stops early, because
                            ' the block is about to be read again.
                            If badValueCount > NumericBlobReader.ReadInt32(25932) Then Exit For
                        Next iCount
                        ' Rereading cuts the text back to the fixed length, returns to the first
                        ' value and reads each Single followed by a fixed gap. Consecutive values
                        ' are then 4 bytes plus that gap apart, instead of 4.
                        If badValueCount > NumericBlobReader.ReadInt32(25940) Then
                            ScanData.Length = NumericBlobReader.ReadInt32(25944)
                            fr.Position = DataStart
                            For iCount As Integer = NumericBlobReader.ReadInt32(25948) To NumPoints Step NumericBlobReader.ReadInt32(25956)
                                ScanData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                                fr.Position = fr.Position + NumericBlobReader.ReadInt32(25952)
                            Next iCount
                        End If
                        ' When the count stayed within the limit, the values from the first pass
                        ' are the ones parsed.
                        If CutStringIntoDecimals(ScanData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(25960))
                    End If

                ElseIf String.Compare(idText, StringBlobReader.ReadString(21349), NumericBlobReader.ReadInt32(25964) <> 0) <> 0 Then
                    Dim msgTimer As New System.Windows.Forms.Timer
                    Dim MessageText As String = StringBlobReader.ReadString(21358)
                    Dim msgboxtitle As String
                    Dim msgStyle As MsgBoxStyle = CType(NumericBlobReader.ReadInt32(25968), MsgBoxStyle)
                    msgboxtitle = StringBlobReader.ReadString(21598)
                    Dim answer As MsgBoxResult
                    ' Two fixed values of ScintagOrVMS preset the answer without showing the box.
                    ' Any other value asks the user, and unlike the other messages this box does
                    ' not check suppressMsg.
                    If ScintagOrVMS = NumericBlobReader.ReadInt32(25972) Then
                        answer = CType(NumericBlobReader.ReadInt32(25976), MsgBoxResult)
                    ElseIf ScintagOrVMS = NumericBlobReader.ReadInt32(25980) Then
                        answer = CType(NumericBlobReader.ReadInt32(25984), MsgBoxResult)
                    Else
                        msgTimer.Interval = NumericBlobReader.ReadInt32(25988)
                        AddHandler msgTimer.Tick, AddressOf tmTick
                        msgTimer.Start()
                        answer = MsgBox(MessageText, msgStyle, msgboxtitle)
                        msgTimer.Stop()
                        msgTimer.Dispose()
                    End If

                    ' The answer picks between two readings and records the choice in
                    ' ScintagOrVMS. While the field keeps that value, the checks above skip the
                    ' question.
                    If CInt(answer) = NumericBlobReader.ReadInt32(25992) Then
                        ScintagOrVMS = NumericBlobReader.ReadInt32(25996)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26000))
                        ' One char chosen by a fixed skip picks the sub-layout. A code that
                        ' matches neither test reads no data and goes on to Bye.
                        Dim subLayout As Short = Convert.ToInt16(br.ReadChar)
                        If subLayout = NumericBlobReader.ReadInt32(26004) Then
                            fr.Position = NumericBlobReader.ReadInt32(26008)
                            br.ReadBytes(NumericBlobReader.ReadInt32(26012))
                            LStart = CDec(br.ReadDouble)
                            While fr.Position <> fr.Length
                                ' AndAlso reads the second and third chars only when the earlier
                                ' ones match, so a partial match leaves the stream just past the
                                ' chars read and the search continues from there.
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26016) AndAlso (Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26020) AndAlso Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26024)) Then
                                    Exit While
                                End If
                            End While
                            ' If the three-char marker is never found, reading resumes at a fixed
                            ' absolute position. Otherwise the stream steps back a fixed amount
                            ' from the end of the marker.
                            If fr.Position = fr.Length Then
                                fr.Position = NumericBlobReader.ReadInt32(26028)
                            Else
                                fr.Position = fr.Position - NumericBlobReader.ReadInt32(26032)
                            End If
                            LStop = CDec(br.ReadDouble)
                            Dim NumPnts As Integer = br.ReadInt32
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26036))
                            Alpha1 = CSng(br.ReadDouble)
                            Alpha2 = CSng(br.ReadDouble)
                            While fr.Position <> fr.Length
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26040) AndAlso (Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26044) AndAlso Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26048)) Then
                                    Exit While
                                End If
                            End While
                            ' If the second marker is not found, the same search is repeated from
                            ' a fixed absolute position.
                            If fr.Position = fr.Length Then
                                fr.Position = NumericBlobReader.ReadInt32(26052)
                                While fr.Position <> fr.Length
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26056) AndAlso (Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26060) AndAlso Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26064)) Then
                                        Exit While
                                    End If
                                End While
                            End If
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26068))
                            Dim iTotalNoOfSteps As Integer = br.ReadInt32
                            ' The step comes from the range and the count. For example, LStart 10,
                            ' LStop 20 and a count of 501 less a fixed offset of 1 give 10 / 500 =
                            ' 0.02. If the count equals the offset, Decimal division throws
                            ' DivideByZeroException into the Catch.
                            LStep = (LStop - LStart) / (iTotalNoOfSteps - NumericBlobReader.ReadInt32(26072))
                            ' When the count is below a fixed minimum, or the sign test on LStep
                            ' or on LStop gives the fixed outcome, the header is read again from
                            ' another fixed position and the count and step are worked out again.
                            If iTotalNoOfSteps < NumericBlobReader.ReadInt32(26076) Or If(Decimal.Compare(LStep, Decimal.Zero) > NumericBlobReader.ReadInt32(26080), 1, 0) = NumericBlobReader.ReadInt32(26084) Or If(Decimal.Compare(LStop, Decimal.Zero) > NumericBlobReader.ReadInt32(26088), 1, 0) = NumericBlobReader.ReadInt32(26092) Then
                                fr.Position = NumericBlobReader.ReadInt32(26096)
                                LStart = CDec(br.ReadDouble)
                                LStop = CDec(br.ReadDouble)
                                junk = br.ReadBytes(NumericBlobReader.ReadInt32(26100))
                                Alpha1 = CSng(br.ReadDouble)
                                Alpha2 = CSng(br.ReadDouble)
                                While fr.Position <> fr.Length
                                    If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26104) AndAlso (Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26108) AndAlso Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26112)) Then
                                        Exit While
                                    End If
                                End While
                                junk = br.ReadBytes(NumericBlobReader.ReadInt32(26116))
                                iTotalNoOfSteps = br.ReadInt32
                                LStep = (LStop - LStart) / (iTotalNoOfSteps - NumericBlobReader.ReadInt32(26120))
                            End If
                            Dim PointData As New StringBuilder("")
                            For iCount As Integer = NumericBlobReader.ReadInt32(26124) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(26132)
                                ' Each point is an Int32 value followed by an Int32 time.
                                ' DefaultCommonStepTime is overwritten for every point, so it ends
                                ' up as the last point's time divided by a fixed Single.
                                PointData.Append(br.ReadInt32.ToString & StringBlobReader.ReadString(1802))
                                DefaultCommonStepTime = br.ReadInt32 / NumericBlobReader.ReadSingle(26128)
                            Next iCount
                            If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                            br.Close()
                            Return CByte(NumericBlobReader.ReadInt32(26136))
                        ElseIf subLayout = NumericBlobReader.ReadInt32(26140) Then
                            ' The other sub-layout reads start and stop from a fixed position,
                            ' with the third char of the marker compared to zero.
                            fr.Position = NumericBlobReader.ReadInt32(26144)
                            br.ReadBytes(NumericBlobReader.ReadInt32(26148))
                            LStart = CDec(br.ReadDouble)
                            LStop = CDec(br.ReadDouble)
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26152))
                            Alpha1 = CSng(br.ReadDouble)
                            Alpha2 = CSng(br.ReadDouble)
                            While fr.Position <> fr.Length
                                If Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26156) AndAlso (Convert.ToInt16(br.ReadChar) = NumericBlobReader.ReadInt32(26160) AndAlso Convert.ToInt16(br.ReadChar) = 0) Then
                                    Exit While
                                End If
                            End While
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26164))
                            Dim iTotalNoOfSteps As Integer = br.ReadInt32
                            LStep = (LStop - LStart) / (iTotalNoOfSteps - NumericBlobReader.ReadInt32(26168))
                            Dim PointData As New StringBuilder("")
                            br.ReadBytes(NumericBlobReader.ReadInt32(26172))
                            ' Each Int32 value is followed by a fixed-length block that is
                            ' skipped, so values lie at a stride wider than four bytes.
                            For iCount As Integer = NumericBlobReader.ReadInt32(26176) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(26184)
                                PointData.Append(br.ReadInt32.ToString & StringBlobReader.ReadString(1802))
                                junk = br.ReadBytes(NumericBlobReader.ReadInt32(26180))
                            Next iCount
                            If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                            br.Close()
                            Return CByte(NumericBlobReader.ReadInt32(26188))
                        End If
                    Else
                        ScintagOrVMS = NumericBlobReader.ReadInt32(26192)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26196))
                        ' In this reading, Alpha1, Alpha2, start and stop are Singles scaled by
                        ' fixed divisors.
                        Alpha1 = br.ReadSingle / NumericBlobReader.ReadSingle(26200)
                        Alpha2 = br.ReadSingle / NumericBlobReader.ReadSingle(26204)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26208))
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26212))
                        LStart = CDec(br.ReadSingle / NumericBlobReader.ReadSingle(26216))
                        LstartTest = CSng(LStart)
                        LStop = CDec(br.ReadSingle / NumericBlobReader.ReadSingle(26220))
                        ' The step is rounded to a fixed number of decimals before scaling.
                        ' Math.Round widens the Single to Double, and a digit count outside 0 to
                        ' 15 would throw into the Catch.
                        LStep = CDec(Math.Round(br.ReadSingle, NumericBlobReader.ReadInt32(26224)) / NumericBlobReader.ReadDouble(26228))
                        Dim iTotalNoOfSteps As Integer = CInt((LStop - LStart) / LStep + 1)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26236))
                        ' An Int32 flag from the file chooses between two fixed skip lengths
                        ' before the data.
                        If br.ReadInt32 = NumericBlobReader.ReadInt32(26240) Then
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26244))
                        Else
                            junk = br.ReadBytes(NumericBlobReader.ReadInt32(26248))
                        End If
                        Dim PointData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(26252) To iTotalNoOfSteps Step NumericBlobReader.ReadInt32(26260)
                            LstartTest = LstartTest + CSng(LStep)
                            If LstartTest > CSng(LStop) Then Exit For
                            ' Each intensity is divided by a fixed Single before being converted
                            ' to text.
                            PointData.Append((br.ReadSingle / NumericBlobReader.ReadSingle(26256)).ToString & StringBlobReader.ReadString(1802))
                        Next iCount
                        If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(26264))
                    End If

                ElseIf String.Compare(idText, StringBlobReader.ReadString(21349), NumericBlobReader.ReadInt32(26268) <> 0) = 0 Then
                    ' The scan count is one char's code, as in the other multi-scan layout, and
                    ' the date is a fixed-length run of chars.
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(26272))
                    Dim NumScans As Short = Convert.ToInt16(br.ReadChar)
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(26276))
                    Dim DateChars As Char() = br.ReadChars(NumericBlobReader.ReadInt32(26280))
                    Dim DateText As String = New String(DateChars)
                    Dim DateFormat As String = StringBlobReader.ReadString(8576)
                    Dim Culture As CultureInfo = CultureInfo.InvariantCulture
                    ' FileDateTime falls back to the current time when the text after a fixed
                    ' index is empty or when TryParseExact with the fixed format, invariant
                    ' culture and fixed styles gives the fixed outcome. Substring throws when the
                    ' index is past the text's end, and the Catch then returns its code.
                    If If(String.IsNullOrEmpty(DateText.Substring(NumericBlobReader.ReadInt32(26284))), 1, 0) = NumericBlobReader.ReadInt32(26288) Or If(Date.TryParseExact(DateText, DateFormat, Culture, CType(NumericBlobReader.ReadInt32(26292), DateTimeStyles), parsedDate), 1, 0) = NumericBlobReader.ReadInt32(26296) Then
                        FileDateTime = Now
                    Else
                        FileDateTime = Date.ParseExact(DateText, DateFormat, Culture)
                    End If
                    br.ReadBytes(NumericBlobReader.ReadInt32(26300))
                    ' A Single in the file header sets DefaultGoniometerRadius for every scan
                    ' count.
                    DefaultGoniometerRadius = br.ReadSingle
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(26304))
                    Alpha1 = CSng(br.ReadDouble)
                    Alpha2 = CSng(br.ReadDouble)
                    br.ReadBytes(NumericBlobReader.ReadInt32(26308))
                    Ratio = CSng(br.ReadDouble)
                    junk = br.ReadBytes(NumericBlobReader.ReadInt32(26312))
                    ' When NumScans equals the fixed value, one scan is read and the method
                    ' returns or jumps to Bye. Any other count shows the message and exports each
                    ' scan.
                    If NumScans = NumericBlobReader.ReadInt32(26316) Then
                        Dim NumPoints As Integer = br.ReadInt32
                        br.ReadBytes(NumericBlobReader.ReadInt32(26320))
                        LStart = CDec(br.ReadDouble)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26324))
                        LStep = CDec(br.ReadDouble)
                        ' The Double read here is discarded, and the Single after it sets
                        ' DefaultCommonStepTime.
                        br.ReadDouble()
                        DefaultCommonStepTime = br.ReadSingle
                        LStop = (NumPoints - NumericBlobReader.ReadInt32(26328)) * LStep + LStart
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26332))
                        ' An Int16 from the file extends the fixed skip before the values. A
                        ' negative total makes ReadBytes throw into the Catch.
                        Dim ExtraLen As Short = br.ReadInt16
                        br.ReadBytes(NumericBlobReader.ReadInt32(26336) + ExtraLen)
                        Dim PointData As New StringBuilder("")
                        For k As Integer = NumericBlobReader.ReadInt32(26340) To NumPoints Step NumericBlobReader.ReadInt32(26344)
                            ' This branch formats each intensity with a format string. The others
                            ' use the current culture's default ToString, so the parser behind
                            ' CutStringIntoDecimals has to accept both.
                            PointData.Append(br.ReadSingle.ToString(StringBlobReader.ReadString(21619)) & StringBlobReader.ReadString(1802))
                        Next k
                        If CutStringIntoDecimals(PointData.ToString, YValues) Then GoTo Bye
                        br.Close()
                        Return CByte(NumericBlobReader.ReadInt32(26348))
                    End If

                    If Not suppressMsg Then
                        Dim msgTimer As New System.Windows.Forms.Timer
                        Dim MessageText As String = Path.GetFileName(Fname) & StringBlobReader.ReadString(3691) & NumScans & StringBlobReader.ReadString(20860)
                        Dim msgboxtitle As String
                        Dim msgStyle As MsgBoxStyle = CType(NumericBlobReader.ReadInt32(26352), MsgBoxStyle)
                        msgboxtitle = StringBlobReader.ReadString(21300)
                        msgTimer.Interval = NumericBlobReader.ReadInt32(26356)
                        AddHandler msgTimer.Tick, AddressOf tmTick
                        msgTimer.Start()
                        Dim answer As MsgBoxResult = MsgBox(MessageText, msgStyle, msgboxtitle)
                        msgTimer.Stop()
                        msgTimer.Dispose()
                    End If

                    ' Every scan except the one at the fixed index first skips a fixed block, so
                    ' the first header is read straight after the file header and later ones after
                    ' the gap between scans.
                    For scan As Integer = NumericBlobReader.ReadInt32(26360) To NumScans Step NumericBlobReader.ReadInt32(26444)
                        If scan <> NumericBlobReader.ReadInt32(26364) Then
                            br.ReadBytes(NumericBlobReader.ReadInt32(26368))
                        End If
                        Dim NumPoints As Integer = br.ReadInt32
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26372))
                        LStart = CDec(br.ReadDouble)
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26376))
                        LStep = CDec(br.ReadDouble)
                        ' The Double read into skippedValue is not used, but reading it moves the
                        ' stream on to the step time that follows.
                        Dim skippedValue As Double = br.ReadDouble
                        DefaultCommonStepTime = br.ReadSingle
                        LStop = (NumPoints - NumericBlobReader.ReadInt32(26380)) * LStep + LStart
                        junk = br.ReadBytes(NumericBlobReader.ReadInt32(26384))
                        Dim ExtraLen As Short = br.ReadInt16
                        br.ReadBytes(NumericBlobReader.ReadInt32(26388) + ExtraLen)
                        Dim ScanData As New StringBuilder("")
                        For iCount As Integer = NumericBlobReader.ReadInt32(26392) To NumPoints Step NumericBlobReader.ReadInt32(26396)
                            ScanData.Append(br.ReadSingle.ToString & StringBlobReader.ReadString(1802))
                        Next iCount
                        If Not CutStringIntoDecimals(ScanData.ToString, YValues) Then
                            br.Close()
                            Return CByte(NumericBlobReader.ReadInt32(26400))
                        End If
                        ' Named with the scan number as in the other multi-scan layout. Existing
                        ' files of the same name are overwritten.
                        Using sw As StreamWriter = New StreamWriter(Path.GetDirectoryName(Fname) & StringBlobReader.ReadString(888) & Path.GetFileNameWithoutExtension(Fname) & StringBlobReader.ReadString(4312) & scan.ToString & StringBlobReader.ReadString(4327))
                            Dim TwoTheta As Decimal = LStart
                            ' One line per YValues element from a fixed start index, with the axis
                            ' advancing by LStep in Decimal.
                            For k As Integer = NumericBlobReader.ReadInt32(26436) To YValues.GetUpperBound(NumericBlobReader.ReadInt32(26432)) Step NumericBlobReader.ReadInt32(26440)
                                sw.WriteLine(TwoTheta.ToString(StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(1802) & YValues(k).ToString(StringBlobReader.ReadString(4349)))
                                TwoTheta = TwoTheta + LStep
                            Next k
                        End Using
                    Next scan
                End If
' Reached by GoTo after a successful parse, and by falling out of the end of the If chain, as the
' per-scan export loops and unmatched sub-layouts do. In that case the fields hold whatever the
' last scan or earlier reads left in them.
Bye:
                br.Close()
            Catch ex As Exception
                ' Shows the full exception text only when the caller passed ShowErr. Otherwise the
                ' failure is reported only through the returned code.
                If sh = ShowErrors.ShowErr Then
                    Dim res As MsgBoxResult = MsgBox(ex.ToString, CType(NumericBlobReader.ReadInt32(26448), MsgBoxStyle), Nothing)
                End If
                Return CByte(NumericBlobReader.ReadInt32(26452))
            End Try
            ' The code returned after Bye, for every path that did not return from inside a
            ' branch.
            Return CByte(NumericBlobReader.ReadInt32(26456))
        End Function
    End Structure
End Class
