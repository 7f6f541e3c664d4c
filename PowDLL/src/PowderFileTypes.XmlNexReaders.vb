' Loads diffraction-scan data from XML files and NeXus/HDF files into private structures that each
' hold an X range (start, stop, step), intensity values and Alpha1/Alpha2/Ratio fields. The XML
' reader runs two passes: a streaming pass reads header numbers only to size the arrays, then a
' document pass reads every DataPoint and recomputes the range from the points it found. The NeXus
' reader builds two dataset paths from the file's entry name and reads the angle axis and the
' intensities from them. fileXYE only declares its fields here.
Imports System.Text
Imports System.Math
Imports System.IO


Partial Public Class PowderFileTypes


#Region "Used Types..."
    Private Structure fileXML
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim Y() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single
        ''' <summary>
        ''' Index of the last DataPoint stored, so the point count is lastIndex + 1; the X range is
        ''' derived from it after parsing.
        ''' </summary>
        Dim lastIndex As Integer
        Dim X() As Decimal
        ''' <summary>
        ''' Returns 0 on any caught exception and a nonzero byte on success; the message box appears
        ''' only when sh is ShowErrors.ShowErr.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim reader As Xml.XmlTextReader = New Xml.XmlTextReader(Fname)
                ' With no resolver, external resources such as DTDs referenced by the file are not
                ' fetched during this pass.
                reader.XmlResolver = Nothing
                ' node names which value the next text node fills; since it starts at 6, a text
                ' node met before any recognized element is parsed as Alpha1.
                Dim node As Integer = 6
                While reader.Read()
                    Select Case reader.NodeType
                        Case Xml.XmlNodeType.Element
                            ' Element names are matched case-insensitively, and each match only
                            ' selects the target for the following text node.
                            If (String.Compare(reader.Name, "StartValue", True) = 0) Then
                                node = 3
                            End If
                            If (String.Compare(reader.Name, "StopValue", True) = 0) Then
                                node = 4
                            End If
                            If (String.Compare(reader.Name, "StepValue", True) = 0) Then
                                node = 5
                            End If
                            If (String.Compare(reader.Name, "Alpha1", True) = 0) Then
                                node = 6
                            End If
                            If (String.Compare(reader.Name, "Alpha2", True) = 0) Then
                                node = 7
                            End If
                            If (String.Compare(reader.Name, "Ratio", True) = 0) Then
                                node = 8
                            End If
                        Case Xml.XmlNodeType.Text
                            If node = 2 Then
                                Select Case reader.Value
                                    Case "PatternData"
                                        node = 3
                                    Case Else
                                        MsgBox("Unknown XML Structure of File!")
                                        Exit Function
                                End Select
                            Else
                                ' After each parse node moves one step on, so after StartValue the
                                ' next text fills LStop, then LStep, then Alpha1 and Alpha2, even
                                ' if the element tags in between differ.
                                If node = 3 Then
                                    Dim tmp As Decimal = Decimal.Parse(reader.Value, Globalization.CultureInfo.InvariantCulture)
                                    LStart = tmp
                                    node = 4
                                Else
                                    If node = 4 Then
                                        Dim tmp As Decimal = Decimal.Parse(reader.Value, Globalization.CultureInfo.InvariantCulture)
                                        LStop = tmp
                                        node = 5
                                    Else
                                        If node = 5 Then
                                            Dim tmp As Decimal = Decimal.Parse(reader.Value, Globalization.CultureInfo.InvariantCulture)
                                            LStep = tmp
                                            node = 6
                                        Else
                                            If node = 6 Then
                                                Dim tmp As Single = Single.Parse(reader.Value, Globalization.CultureInfo.InvariantCulture)
                                                Alpha1 = tmp
                                                node = 7
                                            Else
                                                If node = 7 Then
                                                    Dim tmp As Single = Single.Parse(reader.Value, Globalization.CultureInfo.InvariantCulture)
                                                    Alpha2 = tmp
                                                    node = 8
                                                    ' Leaving the loop here means this pass never
                                                    ' reaches the DataPoint elements, and Ratio text is
                                                    ' never parsed.
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Case Else

                            Exit Select
                    End Select

                End While
                reader.Close()
                ' The header range only sizes the arrays: ReDim n + 1 gives n + 2 slots, and a
                ' file with more DataPoints than that throws IndexOutOfRange, which is caught and
                ' returns 0.
                Dim pointCount As Integer = CInt(CalcHowManyY(LStart, LStop, LStep))
                ReDim Y(pointCount + 1)
                ReDim X(pointCount + 1)
                ' The file is opened again and read in full, because the first reader stopped
                ' early and was closed.
                Dim xmlDoc = New Xml.XmlDocument()
                xmlDoc.Load(Fname)
                Dim reader2 As Xml.XmlNodeReader = New Xml.XmlNodeReader(xmlDoc)
                Dim i As Integer
                While reader2.Read()
                    Select Case reader2.NodeType
                        Case Xml.XmlNodeType.Element
                            If (String.Compare(reader2.Name, "DataPoint", True) = 0) Then
                                ' NumberStyles.Any with the invariant culture accepts forms such
                                ' as "1.5E+1" or a leading sign, always with '.' as the decimal
                                ' point.
                                X(i) = Decimal.Parse(reader2.GetAttribute("X"), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
                                Y(i) = Decimal.Parse(reader2.GetAttribute("Y"), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
                                i = i + 1
                                ' lastIndex holds the last filled index, not the point count.
                                lastIndex = i - 1
                            End If
                            Exit Select
                    End Select

                End While
                ' Trims the oversized arrays down to the points actually read.
                ReDim Preserve Y(lastIndex)
                ReDim Preserve X(lastIndex)
                ' The header values are replaced by the data itself: for X = 10.00, 10.02, 10.04,
                ' lastIndex is 2, so LStep = (10.04 - 10.00) / 2 = 0.02.
                LStart = X(0)
                LStop = X(lastIndex)
                ' With a single DataPoint, or none (X(0) is then 0), lastIndex is 0 and Decimal
                ' division by zero throws, so the method returns 0.
                LStep = (LStop - LStart) / lastIndex
            Catch ex As Exception
                If CBool(sh = ShowErrors.ShowErr) Then
                    MsgBox(ex.Message)
                End If
                Return False
            End Try
            Return True
        End Function
    End Structure

    Private Structure fileNEX
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        Dim y() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single
        ''' <summary>
        ''' Unlike the XML reader, a failure here, including a caught exception, returns
        ''' BadDataInHDF rather than 0.
        ''' </summary>
        Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Try
                Dim sb As New StringBuilder(2000)
                ' The entry name is read back from sb after the call and becomes the shared suffix
                ' of both dataset paths.
                ReadNexusEntryName(Fname, sb, sb.Length)
                Dim sEntry As String = sb.ToString
                Dim SX As String = XHdfPath & sEntry
                Dim SY As String = YHdfPath & sEntry
                Dim angles() As Decimal
                If Not ReadNexusDataset(SX, angles) Then Return BadDataInHDF

                LStart = angles(0)
                ' The step comes from the first two angles alone: angles 5.00, 5.01, ..., 90.00
                ' give LStart 5.00, LStep 0.01, LStop 90.00; fewer than two angles throws and is
                ' caught.
                LStep = angles(1) - angles(0)
                LStop = angles(UBound(angles))

                ' The intensities are written straight into y, so y and angles are matched by
                ' index.
                If Not ReadNexusDataset(SY, y) Then Return BadDataInHDF

            Catch ex As Exception
                If CBool(sh = ShowErrors.ShowErr) Then
                    MsgBox(ex.Message)
                End If
                Return BadDataInHDF
            End Try
            Return True
        End Function
    End Structure
#End Region

#Region "Variables.."
    Partial Private Structure fileXYE
        Dim LStart As Decimal
        Dim LStop As Decimal
        Dim LStep As Decimal
        ''' <summary>
        ''' Intensity values for the X range given by LStart, LStop and LStep.
        ''' </summary>
        Dim Values() As Decimal
        Dim Alpha1 As Single
        Dim Alpha2 As Single
        Dim Ratio As Single
    End Structure
#End Region


End Class
