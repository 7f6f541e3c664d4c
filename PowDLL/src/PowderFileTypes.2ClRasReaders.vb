' Reads two text diffraction formats into a start angle, step, stop angle and an array of Y
' counts, each through a FromFileToObject that returns a ReturnTypes code as a Byte. Both readers
' first gather header text and pick single values out of it with ReturnFirstValueFromString. They
' then parse the remaining numbers with CutStringIntoDecimals as alternating x,y pairs. Any
' exception, including too few numbers to compute a step, ends in ConstructorError, with a message
' box only when ShowErr is passed. The RAS reader also appends each y value to EsdList and can
' lift zero counts to one when Correct0to1counts is set, while filePLV holds fields only.
Partial Public Class PowderFileTypes
    Private Structure file2CL
        Dim LStart, LStop, LStep As Decimal
        Dim Y() As Decimal
        Dim Alpha1, Alpha2, Ratio As Single
        Dim NofPoints As Single
        Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = PowderFileTypes.ShowErrors.DontShowErr) As Byte
            Try
                Dim sfile As IO.StreamReader = IO.File.OpenText(Fname)
                Dim tmp As String = String.Empty
                Dim dump As String = String.Empty
                tmp = sfile.ReadLine()
                While tmp IsNot Nothing AndAlso Trim(tmp) <> Chr(2)
                    dump = dump & tmp & " "
                    tmp = sfile.ReadLine()
                End While
                Alpha1 = CSng(ReturnFirstValueFromString(dump, "ALP " & Chr(1), Chr(20)))
                NofPoints = CSng(ReturnFirstValueFromString(dump, "NU " & Chr(1), Chr(20)))
                sfile.ReadLine()
                sfile.ReadLine()
                sfile.ReadLine()
                tmp = sfile.ReadToEnd()
                Dim numbers As Decimal() = Nothing
                If CutStringIntoDecimals(tmp, numbers) = False Then
                    sfile.Close()
                    Return ReturnTypes.FileReadingError
                Else
                    LStep = numbers(2) - numbers(0)
                    LStart = numbers(0)
                    LStop = numbers(UBound(numbers) - 1)
                    ReDim Y(UBound(numbers) \ 2)
                    Dim yIndex As Integer = 0
                    For i As Integer = 1 To UBound(numbers) Step 2
                        Y(yIndex) = numbers(i)
                        yIndex += 1
                    Next
                End If
                sfile.Close()
            Catch ex As Exception
                If sh = PowderFileTypes.ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return ReturnTypes.ConstructorError
            End Try
            Return ReturnTypes.OK
        End Function
    End Structure
    Private Structure fileRAS
        Dim tmpPIN() As Decimal
        Dim LStart, LStop, LStep As Decimal
        Dim Y() As Decimal
        Dim Alpha1, Alpha2, Ratio As Single
        Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = PowderFileTypes.ShowErrors.DontShowErr) As Byte
            Try
                Dim sfile As IO.StreamReader = IO.File.OpenText(Fname)
                Dim tmp As String = String.Empty
                Dim dump As String = String.Empty
                tmp = sfile.ReadLine()
                ' Only files whose first line starts with "NOVAL" are parsed; otherwise the reader
                ' returns FileReadingError, with a message box only with ShowErr.
                If Left(tmp, 5) = "NOVAL" Then
                    Do
                        tmp = String.Empty
                        tmp = sfile.ReadLine() & " "
                        dump = tmp
                        If InStr(tmp, "LIMCO " & Chr(1)) > 0 Then
                            Dim rv As Decimal = ReturnFirstValueFromString(tmp, "LIMCO " & Chr(1), Chr(1))
                            Alpha1 = CSng(rv)
                        ElseIf InStr(tmp, "LIMCO" & Chr(2)) > 0 Then
                            Dim rv As Single = CSng(ReturnFirstValueFromString(tmp, "LIMCO" & Chr(2), Chr(1)))
                            Alpha2 = rv
                        ElseIf InStr(tmp, "LINEAR" & Chr(4)) > 0 Then
                            Dim rv As Decimal = ReturnFirstValueFromString(tmp, "LINEAR" & Chr(4), Chr(1))
                            LStart = rv
                        ElseIf InStr(tmp, "STEP" & Chr(3)) > 0 Then
                            Dim rv As Decimal = ReturnFirstValueFromString(tmp, "STEP" & Chr(3), Chr(1))
                            LStep = rv
                        ElseIf InStr(tmp, "STOP" & Chr(3)) > 0 Then
                            Dim rv As Decimal = ReturnFirstValueFromString(tmp, "STOP" & Chr(3), Chr(1))
                            LStop = rv
                        End If
                    Loop While InStr(tmp, "DATA_START") <= 0 AndAlso Not sfile.EndOfStream
                    tmp = String.Empty
                    dump = String.Empty
                    ' tmp starts empty so the loop runs at least once; data ends at a line holding
                    ' only Chr(2), or at the end of the file.
                    While tmp IsNot Nothing AndAlso Trim(tmp) <> Chr(2)
                        dump = dump & tmp & " "
                        tmp = sfile.ReadLine()
                    End While
                    Dim numbers As Decimal() = Nothing
                    If CutStringIntoDecimals(dump, numbers) = False Then
                        sfile.Close()
                        Return ReturnTypes.FileReadingError
                    Else
                        Dim pairList As New ArrayList
                        For k As Long = 1 To UBound(numbers) Step 2
                            EsdList.Add(numbers(k))
                            For j As Long = k - 1 To k - 0
                                pairList.Add(numbers(j))
                            Next
                        Next
                        LStep = CDec(pairList(2) - pairList(0))
                        LStart = CDec(pairList(0))
                        LStop = CDec(pairList(pairList.Count - 2))
                        ReDim Y(pairList.Count \ 2 - 1)
                        Dim yIndex As Integer = 0
                        For i As Integer = 1 To pairList.Count Step 2
                            If Correct0to1counts Then
                                If pairList(i) = 0 Then
                                    Y(yIndex) = 1D
                                Else
                                    Y(yIndex) = CDec(pairList(i))
                                End If
                            Else
                                Y(yIndex) = CDec(pairList(i))
                            End If
                            yIndex += 1
                        Next
                    End If
                Else
                    If sh = PowderFileTypes.ShowErrors.ShowErr Then MsgBox("The Diffraction File has an invalid header. The file maybe invalid. The DLL cannot continue.", MsgBoxStyle.Critical)
                    sfile.Close()
                    Return ReturnTypes.FileReadingError
                End If
                sfile.Close()
            Catch ex As Exception
                If sh = PowderFileTypes.ShowErrors.ShowErr Then
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End If
                Return ReturnTypes.ConstructorError
            End Try
            Return ReturnTypes.OK
        End Function
    End Structure
    Partial Private Structure filePLV
        Dim PairValues() As Decimal
        Dim LStart, LStop, LStep As Decimal
        Dim YValues() As Decimal
        Dim Alpha1, Alpha2, Ratio As Single
    End Structure
End Class
