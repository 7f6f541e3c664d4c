Imports System.IO
Imports Ionic.Zip

Partial Public Class PowderFileTypes
    ''' <summary>
    ''' Returns False for a blank name, a missing file, an unknown format or a failed load. On a
    ''' failed load, q still holds the new reader.
    ''' </summary>
    Public Function LoadDataFromFile(ByVal sFile As String, ByRef q As Object, ByVal sE As ShowErrors) As Boolean
        If Trim(sFile) = "" Then
            If sE = PowderFileTypes.ShowErrors.ShowErr Then MsgBox(CStr(PowDLLstrings(1)), MsgBoxStyle.Critical)
            Return False
        End If
        If Not File.Exists(sFile) Then
            If sE = ShowErrors.ShowErr Then MsgBox(CStr(PowDLLstrings(60)), MsgBoxStyle.Critical)
            Return False
        End If
        Dim fi As String
        ' When the shared alwaysXY flag is set, format detection is skipped and every file goes to
        ' the XY reader, for all callers.
        If Not alwaysXY Then fi = Getxyampphet(sFile) Else fi = PowDLLstrings(99)
        ' This shared timestamp is overwritten on every call that gets past the existence check,
        ' even when the format later turns out unknown.
        FileDateTime = File.GetLastWriteTime(sFile)
        Select Case fi
            Case PowDLLstrings(104)
                Dim r As New fileCPI
                q = r
            Case PowDLLstrings(99)
                Dim r As New fileXY
                q = r
            Case PowDLLstrings(111)
                Dim r As New fileDBW
                q = r
            Case PowDLLstrings(118)
                Dim r As New fileXDD
                q = r
            Case PowDLLstrings(125)
                Dim r As New fileXDA
                q = r
            Case PowDLLstrings(132)
                Dim r As New fileMDI
                q = r
            Case PowDLLstrings(139)
                Dim r As New fileUXD
                q = r
            Case PowDLLstrings(146)
                Dim r As New fileGSAS
                q = r
            Case PowDLLstrings(155)
                Dim r As New fileGSA
                q = r
            Case PowDLLstrings(162)
                Dim r As New fileUDF
                q = r
            Case PowDLLstrings(169)
                Dim r As New fileDAT
                q = r
            Case PowDLLstrings(176)
                Dim r As New fileRIG
                q = r
            Case PowDLLstrings(183)
                Dim r As New fileRAW
                q = r
            Case PowDLLstrings(190)
                Dim r As New fileRD
                q = r
            Case PowDLLstrings(195)
                Dim r As New fileARD
                q = r
            ' Two detected format names share the CIF reader.
            Case PowDLLstrings(202), PowDLLstrings(209)
                Dim r As New fileCIF
                q = r
            Case PowDLLstrings(216)
                Dim r As New fileInel
                q = r
            Case PowDLLstrings(225)
                Dim r As New file2CL
                q = r
            Case PowDLLstrings(232)
                Dim r As New fileXRDML
                q = r
            Case PowDLLstrings(243)
                Dim r As New fileCIN
                q = r
            Case PowDLLstrings(250)
                Dim r As New fileEDX
                q = r
            Case PowDLLstrings(257)
                Dim r As New fileXYE
                q = r
            Case PowDLLstrings(264)
                Dim r As New fileSD
                q = r
            Case PowDLLstrings(269)
                Dim r As New filePLV
                q = r
            Case PowDLLstrings(276)
                Dim r As New fileNEX
                q = r
            Case PowDLLstrings(283)
                Dim r As New fileXML
                q = r
            Case PowDLLstrings(290)
                Dim r As New fileBRML
                q = r
            Case PowDLLstrings(299)
                Dim r As New fileRAS
                q = r
            Case PowDLLstrings(306)
                Dim r As New fileRASX
                q = r
            ' q is left unchanged here.
            Case Else
                'Then we have an unknown file type
                If sE = ShowErrors.ShowErr Then MsgBox(PowDLLstrings(315) & fi & PowDLLstrings(320), MsgBoxStyle.Critical)
                Return False
        End Select

        ' The reader's load method is called late-bound by name with the path and error mode, so
        ' every reader class must expose that method with a matching signature, or the call fails
        ' at run time.
        If CallByName(q, PowDLLstrings(403), CallType.Method, sFile, sE) = True Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
