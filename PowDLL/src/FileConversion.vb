Imports System.IO
Imports PowDLL.PowderDFile

Partial Public Class PowderFileTypes
    ''' <summary>
    ''' Loads Source through LoadDataFromFile and returns the reader's pattern in info as a new
    ''' AsciiFileType, read the way the program reads a loaded file. False when the load fails.
    ''' </summary>
    Private Function ReadThisFileInfo(ByVal Source As String, ByRef info As Object, ByVal sE As ShowErrors) As Boolean
        Dim q As Object = Nothing
        If Not LoadDataFromFile(Source, q, sE) Then Return False
        Dim rec As New AsciiFileType
        rec.YValues = q.y
        ReDim rec.XValues(UBound(rec.YValues))
        For i As Integer = 0 To UBound(rec.XValues)
            rec.XValues(i) = q.LStart + i * q.LStep
        Next
        rec.Wavelength = New Single() {q.Alpha1, q.Alpha2, q.Ratio}
        info = rec
        Return True
    End Function

    Private Function WriteThisFileInfo(ByVal info As AsciiFileType, ByVal Destination As String, ByVal sE As ShowErrors) As Boolean
        Return WriteDataToFile(info, Destination, sE)
    End Function

    ''' <summary>
    ''' Names the format of a file from its extension, as the label LoadDataFromFile's dispatch
    ''' uses for that format's reader. An unknown extension is answered with itself.
    ''' </summary>
    Private Shared Function GetFormatLabel(ByVal sFile As String) As String
        Dim ext As String = Path.GetExtension(sFile).ToLower
        Select Case ext
            Case ".cpi" : Return PowDLLstrings(104)
            Case ".xy" : Return PowDLLstrings(99)
            Case ".dbw" : Return PowDLLstrings(111)
            Case ".xdd" : Return PowDLLstrings(118)
            Case ".xda" : Return PowDLLstrings(125)
            Case ".mdi" : Return PowDLLstrings(132)
            Case ".uxd" : Return PowDLLstrings(139)
            Case ".gsas" : Return PowDLLstrings(146)
            Case ".gsa" : Return PowDLLstrings(155)
            Case ".udf" : Return PowDLLstrings(162)
            Case ".dat" : Return PowDLLstrings(169)
            Case ".asc" : Return PowDLLstrings(176)
            Case ".raw" : Return PowDLLstrings(183)
            Case ".rd" : Return PowDLLstrings(190)
            Case ".ard" : Return PowDLLstrings(195)
            Case ".cif" : Return PowDLLstrings(202)
            Case ".esg" : Return PowDLLstrings(209)
            Case ".inel" : Return PowDLLstrings(216)
            Case ".2cl" : Return PowDLLstrings(225)
            Case ".xrdml" : Return PowDLLstrings(232)
            Case ".cin" : Return PowDLLstrings(243)
            Case ".edx" : Return PowDLLstrings(250)
            Case ".xye" : Return PowDLLstrings(257)
            Case ".sd" : Return PowDLLstrings(264)
            Case ".plv" : Return PowDLLstrings(269)
            Case ".nex" : Return PowDLLstrings(276)
            Case ".xml" : Return PowDLLstrings(283)
            Case ".brml" : Return PowDLLstrings(290)
            Case ".ras" : Return PowDLLstrings(299)
            Case ".rasx" : Return PowDLLstrings(306)
            Case Else : Return ext
        End Select
    End Function
End Class
