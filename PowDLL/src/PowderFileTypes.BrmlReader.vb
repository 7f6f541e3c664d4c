Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Xml
Imports Singletons

Partial Public Class PowderFileTypes

    Partial Private Structure fileBRML
        ''' <summary>
        ''' Fills this structure's LStart, LStop, LStep, Alpha1, Alpha2, Ratio and Intensities from
        ''' the file Fname and returns a status byte. The leading characters of the file choose one
        ''' of two container formats: a ZIP read with Ionic.Zip, or a multi-part archive unpacked by
        ''' ArchiveParts.ExtractAll. Any other signature, and any exception raised anywhere in the
        ''' body, returns the same failure code from offset 4596. The exception path also shows a
        ''' message box, but only when sh is ShowErr. Reaching the end returns the code from offset
        ''' 4600.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String,
                                         Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte

            ' Reads data from BRML data file into object
            Dim zipped As Boolean = CBool(NumericBlobReader.ReadInt32(4200))
            ' istart is reused below as a character position inside each datum string, not as a
            ' file offset.
            Dim istart As Integer = NumericBlobReader.ReadInt32(4204)
            ' Declared outside every loop, so the count carries across all data files read in the
            ' single-file branch.
            Dim pointCount As Integer
            Try
                ' All extracted entries and intermediate XML files live in this folder under the
                ' user's temp directory, so later paths are built by appending to xmlTemp.
                Dim xmlTemp As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, StringBlobReader.ReadString(2256))
                If Not Directory.Exists(xmlTemp) Then
                    Directory.CreateDirectory(xmlTemp)
                End If
                ' ChDir changes the process-wide current directory, so any relative path resolved
                ' later in the process points here.
                ChDir(xmlTemp)
                ' Read sharing lets ZipFile.Read below open the file while this stream is open.
                Dim fs As System.IO.FileStream = System.IO.File.Open(Fname, CType(NumericBlobReader.ReadInt32(4208), FileMode), FileAccess.Read, FileShare.Read)
                ' The reader is used only to pull the signature characters; the formats themselves
                ' are read again by name.
                Dim binrd As System.IO.BinaryReader = New System.IO.BinaryReader(fs)
                ' ReadChars returns fewer characters when the file is shorter than the requested
                ' count, so the comparisons below simply fail and control reaches the final Else.
                Dim signatureChars() As Char = binrd.ReadChars(NumericBlobReader.ReadInt32(4212))
                Dim Stemp As String = New String(signatureChars)
                ' The signature decides the branch: this one is the ZIP layout handled through
                ' Ionic.Zip.
                If New String(signatureChars) = StringBlobReader.ReadString(2279) Then
                    Dim zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Fname)
                    Try
                        ' The trailing separator stops a sibling folder that shares the prefix
                        ' from passing the check.
                        Dim baseFull As String = Path.GetFullPath(xmlTemp)
                        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                            baseFull &= Path.DirectorySeparatorChar
                        End If
                        ' Each entry is checked on its own before extraction; the table-supplied
                        ' ExtractExistingFileAction decides what happens to a file left in the
                        ' temp folder by an earlier run.
                        For Each f As Ionic.Zip.ZipEntry In zip
                            ' Entries whose combined full path falls outside the temp folder
                            ' are skipped rather than extracted.
                            If Path.GetFullPath(Path.Combine(baseFull, f.FileName)).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                                f.Extract(xmlTemp, CType(NumericBlobReader.ReadInt32(4220), Ionic.Zip.ExtractExistingFileAction))
                            End If
                        Next
                    Finally
                        ' Disposing in Finally releases the archive even when an extraction
                        ' throws; that exception then reaches the outer Catch.
                        If Not zip Is Nothing Then
                            CType(zip, System.IDisposable).Dispose()
                        End If
                    End Try
                    ' The count of matching files in the extracted subfolder picks the path. When
                    ' it equals one table value, a single-scan read runs. When it exceeds another,
                    ' each scan is exported to text. Any other count skips both, and the function
                    ' still returns the success code with the fields unchanged.
                    Dim fileCount As Integer = New DirectoryInfo(xmlTemp & StringBlobReader.ReadString(2962)).GetFiles(StringBlobReader.ReadString(2987)).Length
                    Dim indx As Integer = NumericBlobReader.ReadInt32(4224)
                    If fileCount = NumericBlobReader.ReadInt32(4228) Then
                        ' Data files are named prefix + index + extension, and the loop stops at
                        ' the first index with no file.
                        For indx = NumericBlobReader.ReadInt32(4232) To fileCount Step NumericBlobReader.ReadInt32(4288)
                            Dim dataFile As String = xmlTemp & StringBlobReader.ReadString(3012) & CStr(indx) & StringBlobReader.ReadString(2030)
                            If Not My.Computer.FileSystem.FileExists(dataFile) Then
                                Exit For
                            End If
                            Dim tDoc As Xml.XmlDocument = New Xml.XmlDocument
                            tDoc.Load(dataFile)
                            ' Every range element whose attribute matches either accepted value
                            ' overwrites LStart, LStop and LStep, so the last match in the
                            ' document wins.
                            Dim elements As Xml.XmlNodeList = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3053))
                            For Each element As Xml.XmlNode In elements
                                ' Attributes(name) yields Nothing when the attribute is absent, so
                                ' .Value throws NullReferenceException and the method returns the
                                ' failure code.
                                Dim level As Object = element.Attributes(StringBlobReader.ReadString(3187)).Value
                                If (level.ToString = StringBlobReader.ReadString(3204)) Or (level.ToString = StringBlobReader.ReadString(3221)) Then
                                    ' CDec parses with the current culture, so the file's decimal
                                    ' separator must match it or the parse throws or misreads.
                                    LStart = CDec(element.SelectSingleNode(StringBlobReader.ReadString(2427)).InnerText)
                                    LStop = CDec(element.SelectSingleNode(StringBlobReader.ReadString(2438)).InnerText)
                                    LStep = CDec(element.SelectSingleNode(StringBlobReader.ReadString(3228)).InnerText)
                                End If
                            Next
                            elements = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3247))
                            For Each element As Xml.XmlNode In elements
                                ' When the attribute matches, zipped is set from the table, which
                                ' switches the string-cutting rule used for every datum below.
                                If element.Attributes(StringBlobReader.ReadString(3336)).Value.ToString = StringBlobReader.ReadString(3353) Then
                                    zipped = CBool(NumericBlobReader.ReadInt32(4256))
                                End If
                            Next
                            elements = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3388))
                            For Each element As Xml.XmlNode In elements
                                ' Alpha1, Alpha2 and Ratio come from the same attribute of three
                                ' child nodes; with several matching elements, the last one wins.
                                Alpha1 = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3572)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                                Alpha2 = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3616)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                                Ratio = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3649)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                            Next
                            ' The point count comes from CalcHowManyY on the range just read, so
                            ' the range loop above must run first.
                            Dim nVals As Decimal = CDec(CalcHowManyY(LStart, LStop, LStep))
                            Dim npts As Integer = CInt(nVals)
                            ' ReDim without Preserve discards any intensities stored from an
                            ' earlier data file. For npts = 100, the array holds 100 plus the
                            ' table offset elements.
                            ReDim Intensities(npts + NumericBlobReader.ReadInt32(4260) - 1)
                            tDoc = New Xml.XmlDocument
                            tDoc.Load(dataFile)
                            Dim nodereader As Xml.XmlNodeReader = New Xml.XmlNodeReader(tDoc)
                            ' ReadElementString consumes the element and advances to the next
                            ' node, so the inner While reads consecutive datum elements without an
                            ' outer Read between them.
                            While nodereader.Read()
                                While nodereader.Name = StringBlobReader.ReadString(3680)
                                    Dim t As String = nodereader.ReadElementString(StringBlobReader.ReadString(3680))
                                    If zipped Then
                                        ' IndexOf returns -1 when the separator is missing, and
                                        ' Left with a length past the end returns the whole
                                        ' string.
                                        istart = t.IndexOf(StringBlobReader.ReadString(1743))
                                        t = Left(t, t.Length - istart)
                                        istart = t.IndexOf(StringBlobReader.ReadString(1743)) + NumericBlobReader.ReadInt32(4264)
                                    Else
                                        ' Everything from istart to the end is parsed as one
                                        ' Decimal, so any extra text after the value makes
                                        ' Convert.ToDecimal throw.
                                        istart = t.IndexOf(StringBlobReader.ReadString(1743)) + NumericBlobReader.ReadInt32(4268)
                                    End If
                                    ' Indices up to and including nVals are written. Past that,
                                    ' the counter keeps advancing but nothing is stored.
                                    If pointCount > nVals Then
                                        pointCount = pointCount + NumericBlobReader.ReadInt32(4276)
                                    Else
                                        Intensities(pointCount) = Convert.ToDecimal(t.Substring(istart))
                                        pointCount = pointCount + NumericBlobReader.ReadInt32(4280)
                                    End If
                                End While
                            End While
                        Next
                        ' Closing here and again after the If block is harmless, because Close on
                        ' an already closed reader or stream does nothing.
                        binrd.Close()
                        fs.Close()
                    ElseIf fileCount > NumericBlobReader.ReadInt32(4292) Then
                        ' The multi-scan notice appears only when suppressMsg is False and names
                        ' the file and its scan count.
                        If Not suppressMsg Then
                            ' The timer starts before the modal MsgBox, so its Tick handler runs
                            ' on the message loop the box pumps. The timer is stopped and disposed
                            ' as soon as MsgBox returns.
                            Dim tm As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
                            Dim msg As String = Path.GetFileName(Fname) & StringBlobReader.ReadString(3691) & CStr(fileCount) & StringBlobReader.ReadString(3712)
                            Dim style As Microsoft.VisualBasic.MsgBoxStyle = CType(NumericBlobReader.ReadInt32(4296), MsgBoxStyle)
                            Dim title As String = StringBlobReader.ReadString(4142)
                            tm.Interval = NumericBlobReader.ReadInt32(4300)
                            AddHandler tm.Tick, New System.EventHandler(AddressOf PowderFileTypes.tmTick)
                            tm.Start()
                            Dim r As MsgBoxResult = MsgBox(msg, style, title)
                            tm.Stop()
                            tm.Dispose()
                        End If
                        ' Each data file in this branch is parsed on its own and written to a
                        ' separate text file tagged with its index.
                        For indx = NumericBlobReader.ReadInt32(4304) To fileCount Step NumericBlobReader.ReadInt32(4508)
                            Dim dataFile As String = xmlTemp & StringBlobReader.ReadString(3012) & CStr(indx) & StringBlobReader.ReadString(2030)
                            If Not My.Computer.FileSystem.FileExists(dataFile) Then
                                Exit For
                            End If
                            Dim tDoc As Xml.XmlDocument = New Xml.XmlDocument
                            tDoc.Load(dataFile)
                            Dim elements As Xml.XmlNodeList
                            Dim LevelCheck As Int32 = NumericBlobReader.ReadInt32(4308)
                            ' SelectSingleNode returns Nothing for a missing node, which makes
                            ' InnerText throw. A file whose level value equals either table value
                            ' is skipped entirely, with no export.
                            LevelCheck = CInt(tDoc.SelectSingleNode(StringBlobReader.ReadString(4187)).InnerText)
                            If Not (LevelCheck = NumericBlobReader.ReadInt32(4312) Or LevelCheck = NumericBlobReader.ReadInt32(4316)) Then
                                elements = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3053))
                                For Each element As Xml.XmlNode In elements
                                    Dim level As Object = element.Attributes(StringBlobReader.ReadString(3187)).Value
                                    If (level.ToString = StringBlobReader.ReadString(3204)) Or (level.ToString = StringBlobReader.ReadString(3221)) Then
                                        LStart = CDec(element.SelectSingleNode(StringBlobReader.ReadString(2427)).InnerText)
                                        LStop = CDec(element.SelectSingleNode(StringBlobReader.ReadString(2438)).InnerText)
                                        LStep = CDec(element.SelectSingleNode(StringBlobReader.ReadString(3228)).InnerText)
                                    End If
                                Next
                                elements = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3247))
                                For Each element As Xml.XmlNode In elements
                                    If element.Attributes(StringBlobReader.ReadString(3336)).Value.ToString = StringBlobReader.ReadString(3353) Then
                                        zipped = CBool(NumericBlobReader.ReadInt32(4340))
                                    End If
                                Next
                                elements = tDoc.GetElementsByTagName(StringBlobReader.ReadString(3388))
                                For Each element As Xml.XmlNode In elements
                                    Alpha1 = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3572)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                                    Alpha2 = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3616)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                                    Ratio = CSng(element.SelectSingleNode(StringBlobReader.ReadString(3649)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).InnerText)
                                Next
                                Dim pointIndex As Integer = NumericBlobReader.ReadInt32(4344)
                                Dim npts As Integer = NumericBlobReader.ReadInt32(4348)
                                npts = CInt(CalcHowManyY(LStart, LStop, LStep))
                                ' The array is resized per data file, so each export reflects only
                                ' that file's points.
                                ReDim Intensities(npts + NumericBlobReader.ReadInt32(4352) - 1)
                                tDoc = New Xml.XmlDocument
                                tDoc.Load(dataFile)
                                ' repeatCount counts the positions where three pairs of earlier
                                ' intensities are equal, a sign that the first extraction rule
                                ' read the wrong field.
                                Dim repeatCount As Integer = NumericBlobReader.ReadInt32(4356)
                                Dim nodereader As Xml.XmlNodeReader = New Xml.XmlNodeReader(tDoc)
                                While nodereader.Read
                                    While nodereader.Name = StringBlobReader.ReadString(3680)
                                        Dim t As String = nodereader.ReadElementString(StringBlobReader.ReadString(3680))
                                        If zipped Then
                                            istart = t.IndexOf(StringBlobReader.ReadString(1743))
                                            t = Left(t, t.Length - istart)
                                            istart = t.IndexOf(StringBlobReader.ReadString(1743)) + NumericBlobReader.ReadInt32(4360)
                                        Else
                                            istart = t.IndexOf(StringBlobReader.ReadString(1743)) + NumericBlobReader.ReadInt32(4364)
                                        End If
                                        Intensities(pointIndex) = Convert.ToDecimal(t.Substring(istart))
                                        pointIndex = pointIndex + NumericBlobReader.ReadInt32(4368)
                                        ' The comparison waits until pointIndex passes the
                                        ' threshold, so the look-back indices stay non-negative.
                                        If pointIndex > NumericBlobReader.ReadInt32(4372) Then
                                            If Intensities(pointIndex - NumericBlobReader.ReadInt32(4376)) = Intensities(pointIndex - NumericBlobReader.ReadInt32(4380)) And Intensities(pointIndex - NumericBlobReader.ReadInt32(4388)) = Intensities(pointIndex - NumericBlobReader.ReadInt32(4392)) And Intensities(pointIndex - NumericBlobReader.ReadInt32(4400)) = Intensities(pointIndex - NumericBlobReader.ReadInt32(4404)) Then
                                                repeatCount = repeatCount + NumericBlobReader.ReadInt32(4412)
                                            End If
                                        End If
                                    End While
                                End While
                                ' With enough repeats, and a recent value unequal to the table
                                ' constant, the file is parsed again by the character-delimited
                                ' rule below.
                                If repeatCount > NumericBlobReader.ReadInt32(4420) And Intensities(pointIndex - NumericBlobReader.ReadInt32(4424)) <> CDec(NumericBlobReader.ReadInt32(4428)) Then
                                    ' Loading into the existing tDoc replaces its content, and
                                    ' pointIndex restarts so the second pass overwrites from index
                                    ' zero.
                                    tDoc.Load(dataFile)
                                    pointIndex = NumericBlobReader.ReadInt32(4436)
                                    Dim secondReader As Xml.XmlNodeReader = New Xml.XmlNodeReader(tDoc)
                                    While secondReader.Read
                                        While secondReader.Name = StringBlobReader.ReadString(3680)
                                            Dim m As String = secondReader.ReadElementString(StringBlobReader.ReadString(3680))
                                            ' valueStart lands just past the first delimiter found
                                            ' at or after the table start index, and valueEnd is
                                            ' the first closing delimiter.
                                            Dim valueStart As Integer = m.IndexOf(ChrW(NumericBlobReader.ReadInt32(4440)), NumericBlobReader.ReadInt32(4444)) + NumericBlobReader.ReadInt32(4448)
                                            Dim valueEnd As Integer = m.IndexOf(ChrW(NumericBlobReader.ReadInt32(4452)), NumericBlobReader.ReadInt32(4456))
                                            ' With valueStart 11 and valueEnd 17, Substring(11, 6)
                                            ' parses characters 11 through 16. If valueEnd comes
                                            ' before valueStart, ArgumentOutOfRangeException ends
                                            ' the read with the failure code.
                                            Intensities(pointIndex) = Convert.ToDecimal(m.Substring(valueStart, valueEnd - valueStart))
                                            pointIndex = pointIndex + NumericBlobReader.ReadInt32(4460)
                                        End While
                                    End While
                                End If
                                ' AppendText adds to an existing file, so running again on the
                                ' same source appends another copy of each scan. The name joins
                                ' the source folder, base name, scan index and extension.
                                Dim fWrt As System.IO.StreamWriter = System.IO.File.AppendText(Path.GetDirectoryName(Fname) & StringBlobReader.ReadString(888) & Path.GetFileNameWithoutExtension(Fname) & StringBlobReader.ReadString(4312) & indx.ToString & StringBlobReader.ReadString(4327))
                                Try
                                    ' The angle written on line i is LStart + i*LStep, for example
                                    ' 10 + 3*0.02 = 10.06 for LStart 10 and LStep 0.02.
                                    Dim angle As Decimal = LStart
                                    Dim i As Integer
                                    For i = NumericBlobReader.ReadInt32(4500) To Intensities.GetUpperBound(NumericBlobReader.ReadInt32(4496)) Step NumericBlobReader.ReadInt32(4504)
                                        ' Each line holds the formatted angle, a separator string
                                        ' and the formatted intensity.
                                        fWrt.WriteLine(angle.ToString(StringBlobReader.ReadString(4334)) & StringBlobReader.ReadString(1802) & Intensities(i).ToString(StringBlobReader.ReadString(4349)))
                                        angle = angle + LStep
                                    Next
                                Finally
                                    ' Dispose in Finally flushes and closes the writer even when
                                    ' formatting throws.
                                    If Not fWrt Is Nothing Then
                                        CType(fWrt, System.IDisposable).Dispose()
                                    End If
                                End Try
                            End If
                        Next
                    End If
                    ' Both sub-branches and the skipped-count case fall through to this close.
                    binrd.Close()
                    fs.Close()
                ElseIf New String(signatureChars) = StringBlobReader.ReadString(4360) Then
                    ' The stream is closed first so ExtractAll can open the same file by name.
                    binrd.Close()
                    fs.Close()
                    ' The returned part count bounds the merge loop below.
                    Dim partCount As Integer = ArchiveParts.ExtractAll(Fname, Fname, xmlTemp)
                    ' DateString is the current system date text, stamped into every fragment
                    ' built below.
                    Dim dateText As String = DateString
                    Dim partDoc As Xml.XmlDocument = New Xml.XmlDocument
                    Dim doc As Xml.XmlDocument = New Xml.XmlDocument
                    Dim xst As Xml.XmlWriterSettings = New Xml.XmlWriterSettings With {.CloseOutput = CBool(NumericBlobReader.ReadInt32(4516))}
                    ' A skeleton document with one root element is written to disk. The merge loop
                    ' then loads it, extends it and saves it once per part.
                    Dim xmlWt As Xml.XmlWriter = Xml.XmlWriter.Create(xmlTemp & StringBlobReader.ReadString(4365), xst)
                    xmlWt.WriteStartDocument()
                    xmlWt.WriteStartElement(StringBlobReader.ReadString(4388))
                    xmlWt.WriteString(StringBlobReader.ReadString(4419))
                    xmlWt.WriteEndElement()
                    xmlWt.WriteEndDocument()
                    xmlWt.Close()
                    Dim partIndex As Integer = NumericBlobReader.ReadInt32(4520)
                    ' cci only bounds the loop; partIndex names the part file and fragment and
                    ' advances separately.
                    For cci As Integer = NumericBlobReader.ReadInt32(4524) To partCount Step NumericBlobReader.ReadInt32(4560)
                        Dim fragmentXml As String = StringBlobReader.ReadString(4432) & CStr(partIndex) & StringBlobReader.ReadString(4455) & dateText & StringBlobReader.ReadString(4460)
                        Dim partFile As String = xmlTemp & StringBlobReader.ReadString(888) & CStr(partIndex) & StringBlobReader.ReadString(2030)
                        partDoc.Load(partFile)
                        ' Reloading from disk each pass makes the previous save the base, so every
                        ' pass reads and writes the whole growing document.
                        doc.Load(xmlTemp & StringBlobReader.ReadString(4365))
                        Dim Element As Xml.XmlElement = doc.DocumentElement
                        Dim fragment As Xml.XmlDocumentFragment = doc.CreateDocumentFragment
                        ' Assigning InnerXml parses the text and throws XmlException when it is
                        ' malformed.
                        fragment.InnerXml = fragmentXml
                        Dim appendedFragment As Xml.XmlNode = Element.AppendChild(fragment)
                        Dim partElement As Xml.XmlElement
                        ' The loop variable is typed XmlElement, so a comment or text node under
                        ' the part root fails the conversion with InvalidCastException.
                        For Each partElement In partDoc.DocumentElement
                            ' ImportNode with deep=True copies the element and its subtree into
                            ' doc, which lets it be appended there.
                            Dim importedElement As Xml.XmlElement = CType(doc.ImportNode(partElement, True), Xml.XmlElement)
                            ' LastChild of the root is the last node the fragment just added, so
                            ' each part's content nests under its own fragment.
                            Dim appendedElement As Xml.XmlNode = doc.DocumentElement.LastChild.AppendChild(importedElement)
                        Next
                        doc.Save(xmlTemp & StringBlobReader.ReadString(4365))
                        partIndex = partIndex + NumericBlobReader.ReadInt32(4556)
                    Next
                    Dim d As Xml.XmlDocument = New Xml.XmlDocument
                    ' The merged document is loaded once and only read from here on.
                    d.Load(xmlTemp & StringBlobReader.ReadString(4365))
                    Dim sl As List(Of String) = New List(Of String)
                    For Each item As Xml.XmlNode In d.GetElementsByTagName(StringBlobReader.ReadString(4477))
                        sl.Add(item.Attributes.ItemOf(StringBlobReader.ReadString(4498)).Value)
                        ' The XPath queries run against the whole document, not against item, so
                        ' every matching element reads the same three nodes.
                        If item.Attributes.ItemOf(StringBlobReader.ReadString(4498)).Value = StringBlobReader.ReadString(4521) Then
                            LStart = CDec(d.SelectSingleNode(StringBlobReader.ReadString(4534)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                            LStep = CDec(d.SelectSingleNode(StringBlobReader.ReadString(4627)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                            LStop = CDec(d.SelectSingleNode(StringBlobReader.ReadString(4728)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                        End If
                    Next
                    ' The same three nodes are read on each pass. If no element of this name
                    ' exists, Alpha1, Alpha2 and Ratio keep their previous values.
                    For Each item As Xml.XmlNode In d.GetElementsByTagName(StringBlobReader.ReadString(4819))
                        Alpha1 = CSng(d.SelectSingleNode(StringBlobReader.ReadString(4846)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                        Alpha2 = CSng(d.SelectSingleNode(StringBlobReader.ReadString(4883)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                        Ratio = CSng(d.SelectSingleNode(StringBlobReader.ReadString(4920)).Attributes.ItemOf(StringBlobReader.ReadString(3605)).Value)
                    Next

                    Dim pointIndex As Integer = NumericBlobReader.ReadInt32(4568)
                    Dim Maxcount As Integer = NumericBlobReader.ReadInt32(4572)
                    Maxcount = CInt(CalcHowManyY(LStart, LStop, LStep))
                    ReDim Intensities(Maxcount + NumericBlobReader.ReadInt32(4576) - 1)
                    Dim nodereader As Xml.XmlNodeReader = New Xml.XmlNodeReader(d)
                    ' This path has no bound check and no zipped handling. More datum elements
                    ' than the array holds end in IndexOutOfRangeException and the failure code.
                    While nodereader.Read
                        While nodereader.Name = StringBlobReader.ReadString(3680)
                            Dim s As String = nodereader.ReadElementString(StringBlobReader.ReadString(3680))
                            istart = s.IndexOf(StringBlobReader.ReadString(1743)) + NumericBlobReader.ReadInt32(4580)
                            Intensities(pointIndex) = Convert.ToDecimal(s.Substring(istart))
                            pointIndex = pointIndex + NumericBlobReader.ReadInt32(4584)
                        End While
                    End While
                    nodereader.Close()

                Else
                    ' Closing the BinaryReader also closes fs, which it wraps.
                    binrd.Close()
                    Return CByte(NumericBlobReader.ReadInt32(4596))
                End If
            Catch ex As Exception
                ' Errors are shown only on request, and the same failure byte is returned in
                ' either case.
                If sh = ShowErrors.ShowErr Then
                    Call MsgBox(StringBlobReader.ReadString(4955) & ex.ToString, CType(NumericBlobReader.ReadInt32(4592), MsgBoxStyle))
                End If
                Return CByte(NumericBlobReader.ReadInt32(4596))
            End Try
            Return CByte(NumericBlobReader.ReadInt32(4600))
        End Function
    End Structure

End Class
