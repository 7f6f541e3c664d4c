Imports Ionic.Zip
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports C1.C1Excel
Imports System
Imports System.Windows.Forms

Partial Public Class PowderFileTypes
    'Write data to file
    Public Function WriteDataToFile(ByVal Sobj As Object, ByVal dFile As String, ByVal sE As ShowErrors) As Boolean
        ' A bare file name with no folder gives an empty directory here, so nothing is written and
        ' False is returned whether or not a message is shown.
        If Path.GetDirectoryName(dFile) = "" Then
            'a folder must be given before attempting to write to any file
            'C1 requires working folder, else default path
            If sE = ShowErrors.ShowErr Then
                Dim result As MsgBoxResult = MsgBox(modErrHandler.ErrMsgPop(52), mDeleteFileBoxStyle)
            End If
            Return False
        End If
        ' baseName is taken from the name the caller passed in, so numbered names always build on
        ' that name.
        Dim baseName As String = Path.GetFileNameWithoutExtension(dFile)
        Dim newName As String = baseName
        If FileIO.FileSystem.FileExists(dFile) Then
            'protects data files
            If ProtectOverwrite Then
                ' When the user confirms, dFile is left unchanged and the writer below replaces
                ' the existing file.
                Dim result As MsgBoxResult = MsgBox(ErrMsg(53, newName, "TextOnly"), mDeleteFileBoxStyle, "")
                'routine does nothing if user says ok to overwrite
                If result = MsgBoxResult.Cancel Then
                    ' Each pass rebuilds the name from baseName, so suffixes never pile up: the
                    ' counter goes 1, 2, 3 and only the last free name is kept. The folder and
                    ' extension of the path are carried over on every pass.
                    Do While FileIO.FileSystem.FileExists(dFile)
                        'increment file name until no file of that name exists
                        TempIntegerCounter += 1
                        newName = baseName
                        Dim numberSuffix As String = ErrMsg(54, TempIntegerCounter)
                        newName = newName & numberSuffix
                        Dim parentFolder As String = FileIO.FileSystem.GetParentPath(dFile)
                        dFile = FileIO.FileSystem.CombinePath(parentFolder, newName & Path.GetExtension(dFile))
                    Loop
                    ' TempIntegerCounter is not local, so it is reset to keep the next save
                    ' numbering from 1 again.
                    TempIntegerCounter = 0
                End If
            Else
                ' With ProtectOverwrite off, an existing file is never overwritten and the user is
                ' not asked; the data always goes to the first free numbered name.
                Do While FileIO.FileSystem.FileExists(dFile)
                    'increment file name until no file of that name exists
                    TempIntegerCounter += 1
                    newName = baseName
                    Dim numberSuffix As String = ErrMsg(54, TempIntegerCounter)
                    newName = newName & numberSuffix
                    Dim parentFolder As String = FileIO.FileSystem.GetParentPath(dFile)
                    dFile = FileIO.FileSystem.CombinePath(parentFolder, newName & Path.GetExtension(dFile))
                Loop
                ' Reset so the next call starts numbering from 1 again.
                TempIntegerCounter = 0
            End If
        End If
        ' The extension is upper-cased so that matching ignores case, for example ".xy" selects
        ' the ".XY" writer. Renaming keeps the extension, so the format is the one the caller
        ' chose.
        Dim fileExt As String = FileIO.FileSystem.GetFileInfo(dFile).Extension.ToUpper
        ' Fobj and Sobj are late-bound, so each writer class and the source object must expose the
        ' properties used below by name. A missing member fails only at run time, not at compile
        ' time.
        Dim Fobj As Object
        ' The chosen writer's own success code; writers differ in what they return.
        Dim okCode As Integer
        Select Case fileExt
            Case ".RAW"
                Fobj = New fileRAW
                With Fobj
                    .XValues = Sobj.XValues
                    .YValues = Sobj.YValues
                    .Sigma = Sobj.Sigma
                    .ZMapMax = Sobj.ZMapMax
                    .Wavelength = Sobj.Wavelength
                    .Comment = Sobj.Comment
                    .Title = Sobj.Title
                End With
            Case ".RD"
                Fobj = New fileRD
                Fobj.Points = Sobj.YValues
                okCode = ReadErrors.NoError
            Case ".XRDML"
                Fobj = New fileXRDML
                Fobj.Y = Sobj.YValues
                okCode = CByte(ShowErrors.DontShowErr)
            Case ".CPI"
                Fobj = New fileCPI
                Fobj.YValues = Sobj.YValues
                okCode = FuncSuccess
            Case ".XY"
                Fobj = New fileXY
                Fobj.YValues = Sobj.YValues
                okCode = FileHeader.FunctionStatus.FINISHED
            Case ".EDX"
                Fobj = New fileEDX
                Fobj.Samples = Sobj.YValues
                okCode = PowderError.Success
            Case ".CIN"
                Fobj = New fileCIN
                Fobj.Samples = Sobj.YValues
                okCode = PowderError.Success
            Case ".XLS"
                Fobj = New fileXLS
                Fobj.YValues = Sobj.YValues
                okCode = ExitSuccess
            Case ".DBW"
                Fobj = New fileDBW
                Fobj.Samples = Sobj.YValues
                okCode = 1
            Case ".XDD"
                Fobj = New fileXDD
                Fobj.Y = Sobj.YValues
                okCode = noErrors
            Case ".XDA"
                Fobj = New fileXDA
                Fobj.Y = Sobj.YValues
                okCode = ExitStates.Normal
            Case ".MDI"
                Fobj = New fileMDI
                Fobj.Y = Sobj.YValues
                okCode = 0
            Case ".UXD"
                Fobj = New fileUXD
                Fobj.Y = Sobj.YValues
                okCode = 1
            Case ".GSAS"
                Fobj = New fileGSAS
                Fobj.Y = Sobj.YValues
                okCode = Common.FromObjectToFileTYPE.Successful
            Case ".GSA"
                Fobj = New fileGSA
                ' The GSA writer takes its ESDs from the list the readers fill.
                If Sobj.Sigma IsNot Nothing Then EsdList = New ArrayList(CType(Sobj.Sigma, Decimal()))
                Fobj.Y = Sobj.YValues
                okCode = FileFormat.ReadStates.Success
            Case ".UDF"
                Fobj = New fileUDF
                Fobj.YValues = Sobj.YValues
                okCode = Singletons.NumericBlobReader.ReadInt32(22252)
            Case ".DAT"
                Fobj = New fileDAT
                Fobj.Y = Sobj.YValues
                okCode = 0
            Case ".RIG", ".ASC"
                Fobj = New fileRIG
                Fobj.Y = Sobj.YValues
                okCode = 0
            Case ".ARD"
                Fobj = New fileARD
                Fobj.Points = Sobj.YValues
                okCode = 0
            Case ".PLV"
                Fobj = New filePLV
                Fobj.YValues = Sobj.YValues
                okCode = BMF_NoError
            ' An extension not listed above, or no extension at all, ends here without writing
            ' anything.
            Case Else
                'Not a defined powder file type
                If sE = ShowErrors.ShowErr Then
                    ' The message is shown only when errors are to be shown; False is returned
                    ' either way.
                    Dim result As MsgBoxResult = MsgBox(ErrMsg(56, fileExt), mDeleteFileBoxStyle)
                End If
                Return False
        End Select
        ' Each case above (but RAW, which has no writer) gave the writer its intensities under its
        ' own field name; the scan range and wavelengths have the same names in every writer. The
        ' record's angles are evenly spaced, so the step is the mean spacing.
        Dim xs() As Decimal = Sobj.XValues
        With Fobj
            .LStart = xs(0)
            .LStop = xs(UBound(xs))
            .LStep = If(UBound(xs) > 0, (xs(UBound(xs)) - xs(0)) / UBound(xs), 0D)
            ' EDX and CIN files hold no wavelengths.
            If fileExt <> ".EDX" AndAlso fileExt <> ".CIN" Then
                .Alpha1 = Sobj.Wavelength(0)
                .Alpha2 = Sobj.Wavelength(1)
                .Ratio = Sobj.Wavelength(2)
            End If
        End With
        ' dFile may now hold a numbered name, and the caller is not told it because the path is
        ' passed ByVal. The result is True only when the chosen writer reports its own success.
        If Fobj.FromObjectToFile(dFile, sE) = okCode Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
