' Loads a Rigaku RASX powder pattern into this structure's fields. FromFileToObject checks the
' file's four-character signature, extracts the zip archive into a temporary folder and, when
' NumFiles is 1, reads two passes from the extracted tree. The first pass takes the scan range and
' Alpha1/Alpha2 from XML. The second parses the profile text into EsdList and Intensities and
' rewrites LStart, LStop and LStep from the data. The result code tells the caller which stage
' failed.
Imports System.IO
Imports System.Xml

Imports Ionic.Zip
Imports C1.C1Excel


Imports Singletons

Partial Public Class PowderFileTypes
    Partial Private Structure fileRASX

        ''' <summary>
        ''' Returns 1 on success, 52 when the profile text cannot be turned into numbers, and 53
        ''' on any exception or a signature mismatch. A message is shown only when sh is ShowErr.
        ''' </summary>
        Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim tmp As Integer
                Dim tempFolder As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, StringBlobReader.ReadString(2256))
                If Not Directory.Exists(tempFolder) Then
                    Dim tempDirectory As DirectoryInfo = Directory.CreateDirectory(tempFolder)
                End If
                ' ChDir changes the process-wide current directory, so relative paths used
                ' elsewhere afterwards resolve inside the temp folder.
                ChDir(tempFolder)

                ' Read sharing lets ZipFile.Read below open the file while this stream is open.
                Dim fs As System.IO.FileStream = System.IO.File.Open(Fname, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim r As System.IO.BinaryReader = New System.IO.BinaryReader(fs)

                ' BinaryReader decodes as UTF-8 by default, so the first four bytes come back as
                ' characters that can be compared with the expected signature string.
                Dim RIGAKU As Char() = r.ReadChars(4)
                Dim RIGAKU_FILE As String = CStr(RIGAKU)
                Dim NumFiles As Integer = NumericBlobReader.ReadInt32(4024)
                Dim i As Integer = NumericBlobReader.ReadInt32(4028)

                If CStr(RIGAKU) = StringBlobReader.ReadString(2279) Then
                    Using zip As ZipFile = ZipFile.Read(Fname)
                        Dim baseFull As String = Path.GetFullPath(tempFolder)
                        ' The trailing separator makes the prefix test below match whole folder
                        ' names; without it a base ending in "ab" would also accept entries
                        ' resolving into a sibling "abc".
                        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                            baseFull &= Path.DirectorySeparatorChar
                        End If
                        Dim e As ZipEntry
                        For Each e In zip
                            ' GetFullPath collapses ".." segments, and Path.Combine returns a
                            ' rooted FileName unchanged, so entries resolving outside the base
                            ' fail the StartsWith test and are not extracted.
                            Dim entryTarget As String = Path.GetFullPath(Path.Combine(baseFull, e.FileName))
                            If entryTarget.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                                ' OverwriteSilently replaces files left in the shared temp folder
                                ' by an earlier load.
                                e.Extract(tempFolder, ExtractExistingFileAction.OverwriteSilently)
                            End If
                        Next
                    End Using

                    Dim CurrNewFolder As New DirectoryInfo(tempFolder & StringBlobReader.ReadString(2284))

                    If NumFiles = 1 Then
                        'старый Rasx формат
                        For i = NumericBlobReader.ReadInt32(4044) To NumFiles
                            Dim FileName2 As String
                            FileName2 = Path.Combine(tempFolder, StringBlobReader.ReadString(2297), CStr(i), StringBlobReader.ReadString(2030))

                            If My.Computer.FileSystem.FileExists(FileName2) Then
                                Dim doc2 As New Xml.XmlDocument
                                doc2.Load(FileName2)
                                Dim nodes3 As XmlNodeList
                                nodes3 = doc2.GetElementsByTagName(StringBlobReader.ReadString(2352))
                                ' If several elements match, the last one's values are the ones
                                ' kept.
                                For Each Node1 As XmlNode In nodes3
                                    ' CDec and CSng parse using the current culture, so text they
                                    ' cannot convert raises an exception that the Catch turns into
                                    ' 53.
                                    LStart = CDec(Node1.Item(StringBlobReader.ReadString(2427)).InnerText)
                                    LStop = CDec(Node1.Item(StringBlobReader.ReadString(2438)).InnerText)
                                    LStep = CDec(Node1.Item(StringBlobReader.ReadString(2447)).InnerText)
                                Next

                                nodes3 = doc2.GetElementsByTagName(StringBlobReader.ReadString(2456))
                                For Each Node1 As XmlNode In nodes3
                                    Alpha1 = CSng(Node1.Item(StringBlobReader.ReadString(2561)).InnerText)
                                    Alpha2 = CSng(Node1.Item(StringBlobReader.ReadString(2596)).InnerText)
                                Next


                            End If
                        Next
                    End If

                    r.Close()
                    fs.Close()

                Else
                    ' This message is shown even when sh is DontShowErr, and 53 follows whether or
                    ' not it appears.
                    If NumFiles > 1 Then
                        MsgBox(StringBlobReader.ReadString(2631), MsgBoxStyle.Information)
                    End If
                    r.Close()
                    Return 53
                End If

                ' This pass runs after the XML pass, so when the profile file exists, its data
                ' replaces the LStart, LStop and LStep read from XML.
                If NumFiles = 1 Then 'у нас может быть 5 файлов (Profile1, Data1, Script1, ScriptCache1, Settings), нас интересует только файл Profile
                    For i = NumericBlobReader.ReadInt32(4064) To NumFiles
                        Dim FileName3 As String
                        FileName3 = Path.Combine(tempFolder, StringBlobReader.ReadString(2811), CStr(i), StringBlobReader.ReadString(2840))

                        If My.Computer.FileSystem.FileExists(FileName3) Then

                            Dim tr As StreamReader = File.OpenText(FileName3)
                            Dim Total_Line As String = "" 'вся строка
                            ' Skipped header lines are only concatenated into Total_Line and are
                            ' not used further.
                            If PowderFileTypes.LinesToIgnoreXY Then
                                For tmp = 1 To PowderFileTypes.LinesToIgnoreXY
                                    Total_Line = Total_Line & tr.ReadLine
                                Next
                            End If

                            Dim Xarray As Decimal()
                            ' Only the text left after the skipped lines is parsed.
                            If Not CutStringIntoDecimals(tr.ReadToEnd, Xarray) Then
                                tr.Close()
                                Return 52
                            End If

                            Dim Xvalues As New ArrayList
                            Dim ii, j As Long
                            ' Every ColumnsToIgnoreXY-th value goes to EsdList, and the values
                            ' just before it are added to Xvalues in descending index order.
                            For ii = NumericBlobReader.ReadInt32(4088) To UBound(Xarray) Step PowderFileTypes.ColumnsToIgnoreXY
                                EsdList.Add(Xarray(ii))
                                For j = ii - 1 To ii - NumericBlobReader.ReadInt32(4096)
                                    Xvalues.Add(Xarray(j))
                                Next
                            Next
                            ' With fewer than two collected values this indexing throws, and the
                            ' Catch returns 53.
                            LStep = Xvalues(1) - Xvalues(0)

                            LStart = Xvalues(0)

                            LStop = Xvalues(Xvalues.Count - 1)
                            ' Xvalues.Count \ 2 - 1 sizes the array from half the collected
                            ' values; 10 or 11 values both give indices 0 to 4, five points.
                            ReDim Intensities(Xvalues.Count \ 2 - 1)
                            Dim pointIndex As Integer = 0
                            Dim jj As Integer
                            ' pointIndex advances once per iteration, so an iteration count above
                            ' the array length throws and ends in 53.
                            For jj = NumericBlobReader.ReadInt32(4144) To Xvalues.Count Step NumericBlobReader.ReadInt32(4180)
                                If PowderFileTypes.Correct0to1counts Then 'можно менять считывание интенсивности в файле, иногда интенсивности = 0 и ошибки возникают при перерисовке
                                    If Xvalues(jj) < 1 Then
                                        Intensities(pointIndex) = 1
                                    Else
                                        Intensities(pointIndex) = Xvalues(jj)
                                    End If
                                Else
                                    Intensities(pointIndex) = Xvalues(jj)
                                End If
                                pointIndex += 1
                            Next
                            tr.Close()
                        End If
                    Next
                End If

            Catch ex As Exception
                If sh = ShowErrors.ShowErr Then
                    Select Case MsgBox(StringBlobReader.ReadString(2849) + ex.Message, MsgBoxStyle.Exclamation)


                    End Select
                End If
                Return 53

            End Try
            ' Also reached when the signature matched but NumFiles was not 1, in which case no
            ' profile was read.
            Return 1
        End Function

    End Structure

    Partial Private Structure fileBRML
        ''' <summary>
        ''' Plain data fields with no logic of their own; the range and intensities are Decimal, and
        ''' Alpha1, Alpha2 and Ratio are Single.
        ''' </summary>
        Public LStart, LStop, LStep As Decimal
        Public Intensities As Decimal()
        Public Alpha1, Alpha2, Ratio As Single
    End Structure
End Class
