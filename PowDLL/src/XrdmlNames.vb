Namespace Common.FileWriters
    ''' <summary>
    ''' Names, fixed values, comments and format strings of the XRDML writer, after the public
    ''' XRDMeasurement schema: xrdMeasurements > sample, xrdMeasurement > usedWavelength,
    ''' incidentBeamPath, diffractedBeamPath, scan > header, dataPoints > positions,
    ''' commonCountingTime, intensities. The XRDML reader finds kAlpha1, kAlpha2,
    ''' ratioKAlpha2KAlpha1, startPosition, endPosition, commonCountingTime and intensities by
    ''' these names.
    ''' </summary>
    Public Module XrdmlNames
        ' Root element
        Public Const cRoot As String = "xrdMeasurements"
        Public Const cXmlns As String = "xmlns"
        Public Const cXmlnsValue As String = "http://www.xrdml.com/XRDMeasurement/1.0"
        Public Const cXmlnsXsi As String = "xmlns:xsi"
        Public Const cXmlnsXsiValue As String = "http://www.w3.org/2001/XMLSchema-instance"
        Public Const cSchemaLocation As String = "xsi:schemaLocation"
        Public Const cSchemaLocationValue As String = "http://www.xrdml.com/XRDMeasurement/1.0 http://www.xrdml.com/XRDMeasurement/1.0/XRDMeasurement.xsd"
        Public Const cStatus As String = "status"
        Public Const cStatusValue As String = "Completed"
        ' The first block under the root is the sample: type, id and name (the file name)
        Public Const cSample As String = "sample"
        Public Const cSampleType As String = "type"
        Public Const cSampleTypeValue As String = "To be analyzed"
        Public Const cSampleId As String = "id"
        Public Const cSampleIdValue As String = "Not specified"
        Public Const cName As String = "name"
        ' The measurement and its wavelengths
        Public Const cMeasurement As String = "xrdMeasurement"
        Public Const cMeasurementType As String = "measurementType"
        Public Const cMeasurementTypeValue As String = "Scan"
        Public Const cUsedWavelength As String = "usedWavelength"
        Public Const cIntended As String = "intended"
        Public Const cIntendedValue As String = "K-Alpha 1"
        Public Const cKalpha1 As String = "kAlpha1"
        Public Const cKalpha2 As String = "kAlpha2"
        Public Const cKbeta As String = "kBeta"
        ''' <summary>Cu K-beta in Å (published tables); written whatever the anode.</summary>
        Public Const cKbetaValue As String = "1.39222"
        Public Const cKalphaRatio As String = "ratioKAlpha2KAlpha1"
        Public Const cUnit As String = "unit"
        Public Const cWavelengthUnit As String = "Angstrom"
        Public Const cWavelengthComment As String = "kAlpha1, kAlpha2 and the ratio are those of the data; kBeta is the Cu value"
        ' Goniometer radius
        Public Const cIncidentBeam As String = "incidentBeamPath"
        Public Const cDiffractedBeam As String = "diffractedBeamPath"
        Public Const cRadius As String = "radius"
        Public Const cRadiusUnit As String = "mm"
        ' The scan and its header
        Public Const cScan As String = "scan"
        Public Const cAppendNumber As String = "appendNumber"
        Public Const cAppendNumberValue As String = "0"
        Public Const cScanMode As String = "mode"
        Public Const cScanModeValue As String = "Continuous"
        Public Const cScanAxis As String = "scanAxis"
        Public Const cScanAxisValue As String = "Gonio"
        Public Const cHeader As String = "header"
        Public Const cStartTimeStamp As String = "startTimeStamp"
        Public Const cEndTimeStamp As String = "endTimeStamp"
        ''' <summary>Date and time parts of an xs:dateTime; the local offset comes from zzz.</summary>
        Public Const cDateFormat As String = "yyyy-MM-dd"
        Public Const cDateTimeSeparator As String = "T"
        Public Const cTimeFormat As String = "HH\:mm\:sszzz"
        Public Const cTimeZone As String = ""
        Public Const cTimeStampComment As String = "Both time stamps are the time of writing, not of the measurement"
        Public Const cAuthor As String = "author"
        Public Const cNotSpecified As String = "Not specified"
        Public Const cSource As String = "source"
        Public Const cSourceItem As String = "applicationSoftware"
        Public Const cSourceAttribute As String = "version"
        Public Const cSourceAttributeValue As String = "Not specified"
        ' The data points
        Public Const cDataPoints As String = "dataPoints"
        Public Const cPositions As String = "positions"
        Public Const cAxis As String = "axis"
        Public Const cAxisValue As String = "2Theta"
        Public Const cPositionUnit As String = "deg"
        Public Const cStart As String = "startPosition"
        Public Const cStop As String = "endPosition"
        ''' <summary>Positions and intensities: up to eight decimals, no trailing zeros.</summary>
        Public Const cNumberFormat As String = "0.########"
        Public Const cStepTime As String = "commonCountingTime"
        Public Const cSec As String = "seconds"
        ''' <summary>Written with cStepTimeComment when the counting time is not known (300).</summary>
        Public Const cStepTimeValue As String = "1"
        Public Const cStepTimeComment As String = "Counting time not known: 1 s is written in its place"
        Public Const cIntensity As String = "intensities"
        Public Const cCounts As String = "counts"
        Public Const cSeparator As String = " "
    End Module
End Namespace
