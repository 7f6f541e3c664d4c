' Picks a reader object for a powder data file and passes the file to it. After checking that the
' path is non-blank and exists, it labels the file's format, records the file's last write time in
' FileDateTime, and stores a new reader instance in q based on that label. It then calls a method
' on that instance by name and returns True only if that call returns True. A message box is shown
' for an error only when sE is ShowErr.
Imports System.IO
Imports Ionic.Zip

Partial Public Class PowderFileTypes
    Public Function LoadDataFromFile(ByVal sFile As String, ByRef q As Object, ByVal sE As ShowErrors) As Boolean
        ' Trim makes a path of only spaces fail this check too.
        If Trim(sFile) = "" Then
            If sE = PowderFileTypes.ShowErrors.ShowErr Then MsgBox(CStr(PowDLLstrings(1)), MsgBoxStyle.Critical)
            Return False
        End If
        If Not File.Exists(sFile) Then
            If sE = ShowErrors.ShowErr Then MsgBox(CStr(PowDLLstrings(60)), MsgBoxStyle.Critical)
            Return False
        End If
        Dim fileType As String
        ' When alwaysXY is set, GetFormatLabel is skipped and every file is read as XY.
        If Not alwaysXY Then fileType = GetFormatLabel(sFile) Else fileType = PowDLLstrings(99)
        ' This runs before the format is matched, so FileDateTime changes even when an unknown
        ' format later returns False.
        FileDateTime = File.GetLastWriteTime(sFile)
        Select Case fileType
            Case PowDLLstrings(104)
                q = New fileCPI
            Case PowDLLstrings(99)
                q = New fileXY
            Case PowDLLstrings(111)
                q = New fileDBW
            Case PowDLLstrings(118)
                q = New fileXDD
            Case PowDLLstrings(125)
                q = New fileXDA
            Case PowDLLstrings(132)
                q = New fileMDI
            Case PowDLLstrings(139)
                q = New fileUXD
            Case PowDLLstrings(146)
                q = New fileGSAS
            Case PowDLLstrings(155)
                q = New fileGSA
            Case PowDLLstrings(162)
                q = New fileUDF
            Case PowDLLstrings(169)
                q = New fileDAT
            Case PowDLLstrings(176)
                q = New fileRIG
            Case PowDLLstrings(183)
                q = New fileRAW
            Case PowDLLstrings(190)
                q = New fileRD
            Case PowDLLstrings(195)
                q = New fileARD
            ' Two format labels share the CIF reader.
            Case PowDLLstrings(202), PowDLLstrings(209)
                q = New fileCIF
            Case PowDLLstrings(216)
                q = New fileInel
            Case PowDLLstrings(225)
                q = New file2CL
            Case PowDLLstrings(232)
                q = New fileXRDML
            Case PowDLLstrings(243)
                q = New fileCIN
            Case PowDLLstrings(250)
                q = New fileEDX
            Case PowDLLstrings(257)
                q = New fileXYE
            Case PowDLLstrings(264)
                q = New fileSD
            Case PowDLLstrings(269)
                q = New filePLV
            Case PowDLLstrings(276)
                q = New fileNEX
            Case PowDLLstrings(283)
                q = New fileXML
            Case PowDLLstrings(290)
                q = New fileBRML
            Case PowDLLstrings(299)
                q = New fileRAS
            Case PowDLLstrings(306)
                q = New fileRASX
            ' No new reader is assigned here, so q keeps whatever the caller passed in.
            Case Else
                'Then we have an unknown file type
                If sE = ShowErrors.ShowErr Then MsgBox(PowDLLstrings(315) & fileType & PowDLLstrings(320), MsgBoxStyle.Critical)
                Return False
        End Select

        ' The call is late-bound, so every reader class needs a method with this name that accepts
        ' sFile and sE; if the method is missing, the call fails at run time.
        If CallByName(q, PowDLLstrings(403), CallType.Method, sFile, sE) = True Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
