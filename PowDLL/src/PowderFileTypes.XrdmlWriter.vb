' Converts the in-memory scan (start angle, stop angle, step and the intensity array Y) into an
' XRDML file on disk. FromObjectToFile first rebuilds the angle axis from LStart and LStep. It can
' then resample onto a new grid by cubic spline, and can move the angles to another anode's
' wavelengths and resample again onto a constant-step grid, with an optional Lorentz–polarisation
' ratio. It can also convert between counts and counts per second. The final LStart, LStop, Y,
' Alpha1, Alpha2 and Ratio are then written with an XmlTextWriter. After a successful write,
' DefaultGoniometerRadius and DefaultCommonStepTime are reset to 317.5 and 300.
#Region "Imports"

Imports System.Text
Imports System.IO
Imports System.Array
Imports System.Xml
Imports PowDLL.Common
Imports PowDLL.Common.FileWriters


#End Region 'Imports

Partial Public Class PowderFileTypes

    Private Partial Structure fileXRDML
        ''' <summary>
        ''' Writes the scan as XRDML. As a side effect it changes LStart, LStop, LStep, Y,
        ''' Alpha1, Alpha2 and Ratio on this object. Returns DontShowErr on success and ShowErr
        ''' when any exception is caught.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            ' x holds the working angle axis: first LStart + i·LStep, then the resampled grid,
            ' then the anode-converted angles that feed the second spline.
            Dim x() As Double
            Dim originalAngles() As Double
            ' w holds the intensities as Double, the y-values passed to the spline together with
            ' x.
            Dim w() As Double
            Dim yy() As Double
            ' l is filled by createX0data with the point count of the grid it returns, and later
            ' is reused as the index when writing intensities.
            Dim l As Integer
            Dim xx() As Double
            ' lpOld and lpNew hold the per-point correction factors at the old and new angles;
            ' they are only filled when LPCorrection is set.
            Dim lpOld() As Double
            Dim lpNew() As Double
            ' This call sits outside the Try, so an exception here reaches the caller instead of
            ' returning ShowErr.
            SetValues(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            ' Any exception from here through the XML write is caught below and turned into a
            ' ShowErr return.
            Try

                ' The original start, stop and step are kept because the Transform branch may
                ' overwrite Me.LStart, Me.LStop and Me.LStep, and then uses these as fallbacks.
                Dim lstartT As Decimal = Me.LStart
                Dim lstopT As Decimal = Me.LStop
                Dim LStepT As Decimal = Me.LStep
                ' li is used as the last index, not a count: the loop runs li + 1 times and reads
                ' Y(li).
                Dim li As Integer = UBound(Me.Y)
                ' Angles are built by repeated Decimal addition, for example LStart 10 and LStep
                ' 0.02 give 10, 10.02, 10.04 exactly, with no binary rounding drift across many
                ' steps.
                Dim currentAngle As Decimal = lstartT
                Dim i As Integer
                For i = 0 To li Step 1
                    ' The arrays grow by one element per iteration, so after the loop each has li
                    ' + 1 entries, matching Y.
                    ReDim Preserve x(i), originalAngles(i)
                    x(i) = currentAngle
                    ' originalAngles keeps the unconverted angles, because the anode conversion overwrites x.
                    ' The Lorentz–polarisation correction needs both the old angle and the new
                    ' one.
                    originalAngles(i) = currentAngle
                    currentAngle = currentAngle + LStepT
                    ReDim Preserve w(i)
                    w(i) = CDbl(Me.Y(i))
                Next
                ' Transform resamples onto a user grid; xmin, xmax and DeltaX replace the original
                ' values only when positive, e.g. xmin 0, xmax 80, DeltaX 0.05 with original start
                ' 5 gives LStart 5, LStop 80, LStep 0.05.
                If Transform Then

                    If xmin > 0 Then
                        Me.LStart = xmin
                    Else
                        Me.LStart = lstartT
                    End If

                    If xmax > 0 Then
                        Me.LStop = xmax
                    Else
                        Me.LStop = lstopT
                    End If

                    If DeltaX > 0 Then
                        Me.LStep = DeltaX
                    Else
                        Me.LStep = LStepT
                    End If
                    ' createX0data builds the target grid from LStart to LStop by LStep and
                    ' reports its length in l.
                    xx = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), l)
                    ' The spline through the li + 1 original (x, w) pairs is evaluated at each of
                    ' the l grid points in xx.
                    yy = dataLib.CSplineAFunc(x, w, li + 1, xx, l)
                    For i = 0 To l - 1
                        ' itype 2 takes square roots and itype 3 takes base-10 logarithms. A
                        ' negative or zero interpolated value gives NaN or negative infinity,
                        ' which makes the later CDec into Y throw, so the function returns
                        ' ShowErr.
                        If itype = 2 Then
                            yy(i) = Math.Sqrt(yy(i))
                        ElseIf itype = 3 Then
                            yy(i) = Math.Log10(yy(i))
                        Else
                            yy(i) = yy(i)
                        End If
                    Next
                    ' x is replaced by the grid so that any anode conversion below works on the
                    ' resampled angles.
                    ReDim x(l - 1)
                    For i = 0 To l - 1
                        x(i) = xx(i)
                    Next i
                    ' Y is rewritten here so that, when no anode change follows, the resampled and
                    ' scaled intensities are what gets written.
                    ReDim Me.Y(l - 1)
                    For i = 0 To l - 1
                        Me.Y(i) = CDec(yy(i))
                    Next i
                    ' The anode change below starts from the resampled pattern.
                    li = l - 1
                    w = yy
                    ' The resampled grid becomes the "old" angles for the Lorentz–polarisation
                    ' ratio.
                    originalAngles = xx

                End If
                ' Conversion runs only when the two anode types differ and DoChangeAnode is set. A
                ' from/to pair with no Case below leaves x and the wavelengths untouched but still
                ' goes through the regridding after the Select.
                If Not (iAnodeTypeFrom = iAnodeTypeTo) And DoChangeAnode Then
                    Select Case iAnodeTypeFrom
                        Case 0
                            Select Case iAnodeTypeTo
                                Case 1
                                    'select cu2cro
                                    For i = 0 To li
                                        ' Each point is halved and turned into radians (x/2·DTR),
                                        ' passed through asin of a wavelength ratio times its
                                        ' sine, and turned back to degrees of 2θ by 2·RTD. If the
                                        ' asin argument goes above 1, the point becomes NaN.
                                        x(i) = (CrKa1 / CrKa2) * Math.Asin((CrKa2 / CrKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    ' The target wavelengths replace Alpha1 and Alpha2 and are
                                    ' written into the usedWavelength element. Ratio is only
                                    ' changed for the branches that assign KaRatio; in every other
                                    ' branch it keeps the value SetValues gave it.
                                    Alpha1 = CrKa1
                                    Alpha2 = CrKa2
                                Case 2
                                    ' select cu2fe
                                    For i = 0 To li
                                        x(i) = (FeKa1 / FeKa2 * 2 * RTD) * Math.Asin((FeKa2 / FeKa1) * Math.Sin(x(i) / 2 * DTR))
                                    Next i
                                    Alpha1 = FeKa1
                                    Alpha2 = FeKa2
                            End Select
                        Case 1
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select cro2cu
                                    For i = 0 To li
                                        x(i) = (CuKa1 / CuKa2) * Math.Asin((CuKa2 / CuKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                Case 2
                                    ' select cro2fe
                                    For i = 0 To li
                                        x(i) = (FeKa1 / FeKa2) * Math.Asin((FeKa2 / FeKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = FeKa1
                                    Alpha2 = FeKa2
                            End Select
                        Case 2
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select fe2cu
                                    For i = 0 To li
                                        x(i) = (CuKa1 / CuKa2) * Math.Asin((CuKa2 / CuKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                Case 1
                                    ' select fe2cro
                                    For i = 0 To li
                                        x(i) = (CrKa1 / CrKa2) * Math.Asin((CrKa2 / CrKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CrKa1
                                    Alpha2 = CrKa2
                            End Select
                        Case 3
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select mo2cu
                                    For i = 0 To li
                                        x(i) = (CuKa1 / CuKa2) * Math.Asin((CuKa2 / CuKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                Case 1
                                    ' select mo2cro
                                    For i = 0 To li
                                        x(i) = (CrKa1 / CrKa2) * Math.Asin((CrKa2 / CrKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CrKa1
                                    Alpha2 = CrKa2
                                Case 2
                                    ' select mo2fe
                                    For i = 0 To li
                                        x(i) = (FeKa1 / FeKa2) * Math.Asin((FeKa2 / FeKa1) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = FeKa1
                                    Alpha2 = FeKa2
                            End Select
                        Case 5  ' user defined
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select user2cu
                                    For i = 0 To li
                                        ' For a user-defined source, the asin argument uses the
                                        ' target Kα1 divided by lAnodeTypeFromOther rather than a
                                        ' ratio of two built-in wavelengths.
                                        x(i) = (CuKa1 / CuKa2) * Math.Asin(CuKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CuKa1
                                    Alpha2 = CuKa2
                                    Ratio = KaRatio
                                Case 1
                                    ' select user2cro
                                    For i = 0 To li
                                        x(i) = (CrKa1 / CrKa2) * Math.Asin(CrKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = CrKa1
                                    Alpha2 = CrKa2
                                Case 2
                                    ' select user2fe
                                    For i = 0 To li
                                        x(i) = (FeKa1 / FeKa2) * Math.Asin(FeKa1 / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * DTR)) * (2 * RTD)
                                    Next i
                                    Alpha1 = FeKa1
                                    Alpha2 = FeKa2
                            End Select
                    End Select
                    ' The converted angles are generally not evenly spaced, so start and stop come
                    ' from the end points and the step comes from the mean spacing below.
                    Me.LStart = CDec(x(0))
                    Me.LStop = CDec(x(li))
                    ' spacings(i) = x(i) − x(i−1) for i ≥ 1; the values are then shifted down one
                    ' slot and the last slot is dropped. For x = 10, 10.1, 10.3 this gives (0.1,
                    ' 0.2), mean 0.15. With a single point the array ends up empty and the Decimal
                    ' division by zero throws, so the function returns ShowErr.
                    Dim spacings(li) As Decimal
                    For i = li To 1 Step -1
                        spacings(i) = CDec(x(i) - x(i - 1))
                    Next
                    For i = 1 To UBound(spacings)
                        spacings(i - 1) = spacings(i)
                    Next
                    ReDim Preserve spacings(UBound(spacings) - 1)
                    Dim lsum As Decimal = 0
                    For i = 0 To spacings.Length - 1
                        lsum = lsum + spacings(i)
                    Next
                    LStep = lsum / CDec(spacings.Length)
                    ' A constant-step grid is rebuilt between the converted end points, and its
                    ' length replaces l.
                    xx = dataLib.createX0data(CDbl(LStart), CDbl(LStop), CDbl(LStep), l)
                    ' The intensities w are interpolated against the converted positions x
                    ' onto the constant-step grid xx.
                    yy = dataLib.CSplineAFunc(x, w, li + 1, xx, l)
                    ' From here on the pattern has the l points of the new grid.
                    li = l - 1
                    ' Each intensity is multiplied by the ratio of the factor (1 +
                    ' cosRad2ThetaM·cos²a)/(sin 2a·sin a) at the new angle to the same factor at
                    ' the old angle, both evaluated index by index.
                    If LPCorrection Then
                        For i = 0 To li
                            ReDim Preserve lpOld(i), lpNew(i)
                            lpOld(i) = (1.0 + cosRad2ThetaM * Math.Cos(originalAngles(i) * DTR) ^ 2) / Math.Sin(originalAngles(i) * 2.0 * DTR) / Math.Sin(originalAngles(i) * DTR)
                            lpNew(i) = (1.0 + cosRad2ThetaM * Math.Cos(xx(i) * DTR) ^ 2) / Math.Sin(xx(i) * 2.0 * DTR) / Math.Sin(xx(i) * DTR)
                            yy(i) = yy(i) * (lpNew(i) / lpOld(i))
                        Next i
                    End If
                    ' Y is rebuilt with the new grid's length from the regridded, optionally
                    ' corrected, intensities.
                    ReDim Me.Y(li)
                    For i = 0 To li
                        Me.Y(i) = CDec(yy(i))
                    Next i

                End If
                ' The check on TimePerStep guards the division. If both COUNTS2CPS and CPS2COUNTS
                ' are set, each value is divided and then multiplied by the same time, so it comes
                ' back essentially unchanged.
                If TimePerStep <> 0 Then
                    For k As Integer = 0 To UBound(Me.Y)
                        If COUNTS2CPS Then
                            Me.Y(k) = CDbl(Me.Y(k)) / PowderFileTypes.TimePerStep
                        End If
                        If CPS2COUNTS Then
                            Me.Y(k) = CDbl(Me.Y(k)) * PowderFileTypes.TimePerStep
                        End If
                    Next
                End If
                ' The writer creates or overwrites Fname in UTF-8; every element and attribute
                ' name and fixed value comes from the imported constants.
                Dim fstream As New XmlTextWriter(Fname, System.Text.Encoding.UTF8)
                fstream.Formatting = Formatting.Indented
                fstream.WriteStartDocument(True)
                ' Nesting built below: root, then sample (closed at once), then measurement, which
                ' contains wavelengths, optional beam radii and the scan with its header and
                ' dataPoints.
                fstream.WriteStartElement(cRoot)
                fstream.WriteAttributeString(cXmlns, cXmlnsValue)
                fstream.WriteAttributeString(cXmlnsXsi, cXmlnsXsiValue)
                fstream.WriteAttributeString(cSchemaLocation, cSchemaLocationValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cSample)
                fstream.WriteAttributeString(cSampleType, cSampleTypeValue)
                fstream.WriteElementString(cSampleId, cSampleIdValue)
                ' Only the file name goes into the sample name, not the directory.
                fstream.WriteElementString(cName, Path.GetFileName(Fname))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cMeasurement)
                fstream.WriteAttributeString(cMeasurementType, cMeasurementTypeValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cUsedWavelength)
                fstream.WriteAttributeString(cIntended, cIntendedValue)
                fstream.WriteStartElement(cKalpha1)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                ' The wavelengths written are those left after any anode conversion, not
                ' necessarily the ones read in.
                fstream.WriteString(CStr(Alpha1))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cKalpha2)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                fstream.WriteString(CStr(Alpha2))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cKbeta)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                fstream.WriteString(cKbetaValue)
                fstream.WriteEndElement()
                fstream.WriteElementString(cKalphaRatio, CStr(Ratio))
                fstream.WriteEndElement()
                fstream.WriteComment(cWavelengthComment)
                ' The radius elements are written only when DefaultGoniometerRadius differs from
                ' 317.5. Because the value is reset after a successful write, a custom radius
                ' applies to that one file.
                If PowderFileTypes.DefaultGoniometerRadius <> 317.5 Then
                    fstream.WriteStartElement(cIncidentBeam)
                    fstream.WriteStartElement(cRadius)
                    fstream.WriteAttributeString(cUnit, cRadiusUnit)
                    fstream.WriteString(CStr(PowderFileTypes.DefaultGoniometerRadius))
                    fstream.WriteEndElement()
                    fstream.WriteEndElement()
                    fstream.WriteStartElement(cDiffractedBeam)
                    fstream.WriteStartElement(cRadius)
                    fstream.WriteAttributeString(cUnit, cRadiusUnit)
                    fstream.WriteString(CStr(PowderFileTypes.DefaultGoniometerRadius))
                    fstream.WriteEndElement()
                    fstream.WriteEndElement()
                End If
                fstream.WriteStartElement(cScan)
                fstream.WriteAttributeString(cAppendNumber, cAppendNumberValue)
                fstream.WriteAttributeString(cScanMode, cScanModeValue)
                fstream.WriteAttributeString(cScanAxis, cScanAxisValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cHeader)
                ' Both timestamps are taken from the clock at write time, so start and end are the
                ' moment of export rather than of measurement.
                fstream.WriteElementString(cStartTimeStamp, Now().ToString(cDateFormat) & cDateTimeSeparator & Now().ToString(cTimeFormat) & cTimeZone)
                fstream.WriteElementString(cEndTimeStamp, Now().ToString(cDateFormat) & cDateTimeSeparator & Now().ToString(cTimeFormat) & cTimeZone)
                fstream.WriteComment(cTimeStampComment)
                fstream.WriteStartElement(cAuthor)
                fstream.WriteElementString(cName, cNotSpecified)
                fstream.WriteEndElement()
                fstream.WriteStartElement(cSource)
                fstream.WriteStartElement(cSourceItem)
                fstream.WriteAttributeString(cSourceAttribute, cSourceAttributeValue)
                fstream.WriteString(cNotSpecified)
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteStartElement(cDataPoints)
                fstream.WriteStartElement(cPositions)
                fstream.WriteAttributeString(cAxis, cAxisValue)
                fstream.WriteAttributeString(cUnit, cPositionUnit)
                ' Only the start and stop positions are written; the number of points is carried
                ' by the count of intensity values.
                fstream.WriteElementString(cStart, LStart.ToString(cNumberFormat))
                fstream.WriteElementString(cStop, LStop.ToString(cNumberFormat))
                fstream.WriteEndElement()
                ' A custom step time is written when DefaultCommonStepTime is not 300; otherwise
                ' the fixed cStepTimeValue is written with an explanatory comment. The value is
                ' reset to 300 after the write.
                If PowderFileTypes.DefaultCommonStepTime <> 300 Then
                    fstream.WriteStartElement(cStepTime)
                    fstream.WriteAttributeString(cUnit, cSec)
                    fstream.WriteString(CStr(PowderFileTypes.DefaultCommonStepTime))
                    fstream.WriteEndElement()
                Else
                    fstream.WriteStartElement(cStepTime)
                    fstream.WriteAttributeString(cUnit, cSec)
                    fstream.WriteString(cStepTimeValue)
                    fstream.WriteEndElement()
                    fstream.WriteComment(cStepTimeComment)
                End If
                fstream.WriteStartElement(cIntensity)
                fstream.WriteAttributeString(cUnit, cCounts)
                ' All values except the last are written with cNumberFormat and a trailing
                ' separator. The loop leaves l at UBound(Y), so the line after it writes the last
                ' value, formatted with CStr, without a separator; e.g. three values write Y(0),
                ' Y(1), then Y(2). A single value skips the loop.
                For l = 0 To UBound(Me.Y) - 1
                    fstream.WriteString(Me.Y(l).ToString(cNumberFormat) & cSeparator)
                Next
                fstream.WriteString(CStr(Me.Y(l)))
                fstream.WriteEndElement()
                ' These close, in order, dataPoints, scan, measurement and the root element.
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndDocument()
                fstream.Close()
                fstream = Nothing
                ' The defaults are reset only on success, since an exception skips these lines.
                PowderFileTypes.DefaultGoniometerRadius = 317.5
                PowderFileTypes.DefaultCommonStepTime = 300
            Catch exp As Exception
                ' The message box appears only when ShowErr was requested; ShowErr is returned
                ' either way.
                If sh = ShowErrors.ShowErr Then
                    Dim ret = MsgBox(exp.ToString, MsgBoxStyle.Exclamation)
                End If
                FromObjectToFile = ShowErrors.ShowErr
                Exit Function
            End Try
            ' Reached only when the Try block completes without an exception.
            FromObjectToFile = ShowErrors.DontShowErr
        End Function

    End Structure

End Class
