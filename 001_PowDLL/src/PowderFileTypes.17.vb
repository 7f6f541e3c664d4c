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
        ''' Writes the scan as XRDML. As a side effect it changes LStart, LStop, LStep, YValues,
        ''' Alpha1, Alpha2 and Ratio on this object. Returns DontShowErr on success and DoShowErr
        ''' when any exception is caught.
        ''' </summary>
        Public Function FromObjectToFile(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
            Dim x() As Double
            Dim y() As Double
            Dim w() As Double
            Dim yy() As Double
            Dim l As Integer
            Dim xx() As Double
            Dim gPol() As Double
            Dim gSD() As Double
            ' This call sits outside the Try, so an exception here reaches the caller instead of
            ' returning DoShowErr.
            SetDefaultAlphas(Alpha1, Alpha2, Ratio, DefaultAlpha1, DefaultAlpha2, DefaultRatio)
            Try

                Dim lstartT As Decimal = Me.LStart
                Dim lstopT As Decimal = Me.LStop
                Dim LStepT As Decimal = Me.LStep
                ' li is used as the last index, not a count: the loop runs li + 1 times and reads
                ' YValues(li).
                Dim li As Integer = GetNoOfData(Me.YValues)
                ' Accumulating in Decimal keeps the grid exact. Start 10 with step 0.02 gives
                ' 10.02, 10.04, … with no binary rounding drift.
                Dim ll As Decimal = lstartT
                Dim i As Integer
                For i = 0 To li Step 1
                    ReDim Preserve x(i), y(i)
                    x(i) = ll
                    ' y keeps the unconverted angles, because the anode conversion overwrites x.
                    ' The Lorentz–polarisation correction needs both the old angle and the new
                    ' one.
                    y(i) = ll
                    ll = ll + LStepT
                    ReDim Preserve w(i)
                    w(i) = CDbl(Me.YValues(i))
                Next
                ' Resampling onto a constant step. A non-positive xmin, xmax or DeltaX falls back
                ' to the scan's own start, stop or step. The loops below treat l as the number of
                ' new points.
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
                    xx = ConstantStepScale(CDbl(LStart), CDbl(LStop), CDbl(LStep), l)
                    yy = LinearInt(x, w, li, xx, l)
                    For i = 0 To l - 1
                        If itype = 2 Then
                            yy(i) = Math.Sqrt(yy(i))
                        ElseIf itype = 3 Then
                            yy(i) = Math.Log10(yy(i))
                        Else
                            yy(i) = yy(i)
                        End If
                    Next
                    ReDim x(l - 1)
                    For i = 0 To l - 1
                        x(i) = xx(i)
                    Next i
                    ReDim YValues(l - 1)
                    For i = 0 To l - 1
                        YValues(i) = CDec(yy(i))
                    Next i

                End If
                ' A source/target pair with no case here leaves x unchanged, but the step and grid
                ' recomputation below still runs. Cases 0–3 differ only in which target constants
                ' they use. The source wavelength enters only in case 5, where lAnodeTypeFromOther
                ' must be nonzero.
                If Not (iAnodeTypeFrom = iAnodeTypeTo) And DoChangeAnode Then
                    Select Case iAnodeTypeFrom
                        Case 0
                            Select Case iAnodeTypeTo
                                Case 1
                                    'select cu2cro
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cr / cKalpha2_Cr) * Math.Asin((cKalpha2_Cr / cKalpha1_Cr) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cr
                                    Alpha2 = cKalpha2_Cr
                                Case 2
                                    ' select cu2fe
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Fe / cKalpha2_Fe * 360.0 / cRadDeg) * Math.Asin((cKalpha2_Fe / cKalpha1_Fe) * Math.Sin(x(i) / 2 * cRadDeg))
                                    Next i
                                    Alpha1 = cKalpha1_Fe
                                    Alpha2 = cKalpha2_Fe
                            End Select
                        Case 1
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select cro2cu
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cu / cKalpha2_Cu) * Math.Asin((cKalpha2_Cu / cKalpha1_Cu) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cu
                                    Alpha2 = cKalpha2_Cu
                                    Ratio = cKalpha2_Cu
                                Case 2
                                    ' select cro2fe
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Fe / cKalpha2_Fe) * Math.Asin((cKalpha2_Fe / cKalpha1_Fe) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Fe
                                    Alpha2 = cKalpha2_Fe
                            End Select
                        Case 2
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select fe2cu
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cu / cKalpha2_Cu) * Math.Asin((cKalpha2_Cu / cKalpha1_Cu) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cu
                                    Alpha2 = cKalpha2_Cu
                                    Ratio = cKalpha2_Cu
                                Case 1
                                    ' select fe2cro
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cr / cKalpha2_Cr) * Math.Asin((cKalpha2_Cr / cKalpha1_Cr) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cr
                                    Alpha2 = cKalpha2_Cr
                            End Select
                        Case 3
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select mo2cu
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cu / cKalpha2_Cu) * Math.Asin((cKalpha2_Cu / cKalpha1_Cu) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cu
                                    Alpha2 = cKalpha2_Cu
                                    Ratio = cKalpha2_Cu
                                Case 1
                                    ' select mo2cro
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cr / cKalpha2_Cr) * Math.Asin((cKalpha2_Cr / cKalpha1_Cr) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cr
                                    Alpha2 = cKalpha2_Cr
                                Case 2
                                    ' select mo2fe
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Fe / cKalpha2_Fe) * Math.Asin((cKalpha2_Fe / cKalpha1_Fe) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Fe
                                    Alpha2 = cKalpha2_Fe
                            End Select
                        Case 5  ' user defined
                            Select Case iAnodeTypeTo
                                Case 0
                                    ' select user2cu
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cu / cKalpha2_Cu) * Math.Asin(cKalpha1_Cu / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cu
                                    Alpha2 = cKalpha2_Cu
                                    Ratio = cKalpha2_Cu
                                Case 1
                                    ' select user2cro
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Cr / cKalpha2_Cr) * Math.Asin(cKalpha1_Cr / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Cr
                                    Alpha2 = cKalpha2_Cr
                                Case 2
                                    ' select user2fe
                                    For i = 0 To li
                                        x(i) = (cKalpha1_Fe / cKalpha2_Fe) * Math.Asin(cKalpha1_Fe / CDbl(lAnodeTypeFromOther) * Math.Sin(x(i) / 2 * cRadDeg)) * (360.0 / cRadDeg)
                                    Next i
                                    Alpha1 = cKalpha1_Fe
                                    Alpha2 = cKalpha2_Fe
                            End Select
                    End Select
                    Me.LStart = CDec(x(0))
                    Me.LStop = CDec(x(li))
                    Dim lavir(li) As Decimal
                    For i = li To 1 Step -1
                        lavir(i) = CDec(x(i) - x(i - 1))
                    Next
                    For i = 1 To UBound(lavir)
                        lavir(i - 1) = lavir(i)
                    Next
                    ReDim Preserve lavir(UBound(lavir) - 1)
                    Dim lsum As Decimal = 0
                    For i = 0 To lavir.Length - 2
                        lsum = lsum + lavir(i)
                    Next
                    ' The converted angles are no longer evenly spaced because Asin is not linear,
                    ' so the new step is an average spacing.
                    LStep = CDec(lsum / CDec(CDec(lavir.Length)))
                    xx = ConstantStepScale(CDbl(LStart), CDbl(LStop), CDbl(LStep), l)
                    ' Original intensities w are interpolated against the converted positions x
                    ' onto the constant-step grid xx.
                    yy = LinearInt(x, w, li, xx, l)
                    If LPCorrection Then
                        For i = 0 To li
                            ReDim Preserve gPol(i), gSD(i)
                            gPol(i) = (1.0 + cosRad2ThetaM / Math.Sin(y(i) * 2.0 * PI / cRadDeg) * Math.Cos(y(i) * PI / cRadDeg) ^ 2) / Math.Sin(y(i) * PI / cRadDeg)
                            gSD(i) = (1.0 + cosRad2ThetaM / Math.Sin(xx(i) * 2.0 * PI / cRadDeg) * Math.Cos(xx(i) * PI / cRadDeg) ^ 2) / Math.Sin(xx(i) * PI / cRadDeg)
                            yy(i) = yy(i) * (gSD(i) / gPol(i))
                        Next i
                    End If
                    ReDim YValues(li)
                    For i = 0 To li
                        YValues(i) = CDec(yy(i))
                    Next i

                End If
                ' A zero TimePerStep skips the conversion, which avoids dividing by zero. If both
                ' COUNTS2CPS and CPS2COUNTS are set, the values are divided and then multiplied
                ' back.
                If TimePerStep <> 0 Then
                    For k As Integer = 0 To GetNoOfData(Me.YValues)
                        If COUNTS2CPS Then
                            Me.YValues(k) = CDbl(Me.YValues(k)) / PowderFileTypes.TimePerStep
                        End If
                        If CPS2COUNTS Then
                            Me.YValues(k) = CDbl(Me.YValues(k)) * PowderFileTypes.TimePerStep
                        End If
                    Next
                End If
                Dim fstream As New XmlTextWriter(Fname, System.Text.Encoding.UTF8)
                fstream.Formatting = Formatting.Indented
                ' True writes standalone="yes" in the XML declaration.
                fstream.WriteStartDocument(True)
                fstream.WriteStartElement(cRoot)
                fstream.WriteAttributeString(cXmlns, cXmlnsValue)
                fstream.WriteAttributeString(cXmlnsXsi, cXmlnsXsiValue)
                fstream.WriteAttributeString(cSchemaLocation, cSchemaLocationValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cCommentElement)
                fstream.WriteAttributeString(cCommentAttribute, cCommentAttributeValue)
                fstream.WriteElementString(cEntry, cEntryValue)
                ' Only the file name goes into the comment entry, not the directory.
                fstream.WriteElementString(cName, Path.GetFileName(Fname))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cSampleElement)
                fstream.WriteAttributeString(cSampleType, cSampleTypeValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cMeas)
                fstream.WriteAttributeString(cMeasurementType, cMeasurementTypeValue)
                fstream.WriteStartElement(cKalpha1)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                fstream.WriteString(CFS(Alpha1))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cKalpha2)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                fstream.WriteString(CFS(Alpha2))
                fstream.WriteEndElement()
                fstream.WriteStartElement(cKbeta)
                fstream.WriteAttributeString(cUnit, cWavelengthUnit)
                fstream.WriteString(cKbetaValue)
                fstream.WriteEndElement()
                fstream.WriteElementString(cKalphaRatio, CFS(Ratio))
                fstream.WriteEndElement()
                fstream.WriteComment(cWavelengthComment)
                ' Radius elements are written only when the radius differs from 317.5.
                If PowderFileTypes.DefaultGoniometerRadius <> 317.5 Then
                    fstream.WriteStartElement(cIncidentBeam)
                    fstream.WriteStartElement(cRad)
                    fstream.WriteAttributeString(cUnit, cRadiusUnit)
                    fstream.WriteString(CFS(PowderFileTypes.DefaultGoniometerRadius))
                    fstream.WriteEndElement()
                    fstream.WriteEndElement()
                    fstream.WriteStartElement(cDiffractedBeam)
                    fstream.WriteStartElement(cRad)
                    fstream.WriteAttributeString(cUnit, cRadiusUnit)
                    fstream.WriteString(CFS(PowderFileTypes.DefaultGoniometerRadius))
                    fstream.WriteEndElement()
                    fstream.WriteEndElement()
                End If
                fstream.WriteStartElement(cScan)
                fstream.WriteAttributeString(cAppendNumber, cAppendNumberValue)
                fstream.WriteAttributeString(cScanMode, cScanModeValue)
                fstream.WriteAttributeString(cScanAxis, cScanAxisValue)
                fstream.WriteAttributeString(cStatus, cStatusValue)
                fstream.WriteStartElement(cHeader)
                ' Both time stamps hold the time of writing, not of measurement.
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
                fstream.WriteStartElement(cDP)
                fstream.WriteStartElement(cPositions)
                fstream.WriteAttributeString(cAxis, cAxisValue)
                fstream.WriteAttributeString(cUnit, cPositionUnit)
                fstream.WriteElementString(cStart, LStart.ToString(cNumberFormat))
                fstream.WriteElementString(cStop, LStop.ToString(cNumberFormat))
                fstream.WriteEndElement()
                ' A step time of 300 writes the fixed cStepTimeValue and an explanatory comment
                ' instead of the number.
                If PowderFileTypes.DefaultCommonStepTime <> 300 Then
                    fstream.WriteStartElement(cStepTime)
                    fstream.WriteAttributeString(cUnit, cSec)
                    fstream.WriteString(CFS(PowderFileTypes.DefaultCommonStepTime))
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
                For l = 0 To GetNoOfData(Me.YValues) - 1
                    fstream.WriteString(Me.YValues(l).ToString(cNumberFormat) & cSeparator)
                Next
                fstream.WriteString(CStr(Me.YValues(l)))
                fstream.WriteEndElement()
                ' These four calls close the data-points, scan, sample and root elements, in that
                ' order. Their count must match the opens above.
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndElement()
                fstream.WriteEndDocument()
                fstream.Close()
                fstream = Nothing
                ' These resets run only after a successful write, so a non-default radius or step
                ' time applies to one file; if an exception occurs first, the custom values carry
                ' over to the next write.
                PowderFileTypes.DefaultGoniometerRadius = 317.5
                PowderFileTypes.DefaultCommonStepTime = 300
            Catch exp As Exception
                If sh = ShowErrors.ShowErr Then
                    Dim ret = MsgBox(exp.ToString, MsgBoxStyle.Exclamation)
                End If
                ' The enum value is returned as the Byte result.
                FromObjectToFile = ShowErrors.ShowErr
                Exit Function
            End Try
            FromObjectToFile = ShowErrors.DontShowErr
        End Function

    End Structure

End Class
