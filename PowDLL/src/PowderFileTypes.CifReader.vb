' Reads a CIF powder X-ray diffraction text file into this structure: the 2θ start, stop and step,
' the wavelength settings and the intensity values. Header lines are gathered until a wavelength
' tag appears, and the range and first wavelength are then taken from that text. The lines that
' follow are read as intensities, one number per line. When a line is not a single number, the
' rest of the file is instead parsed as rows of three numbers, and the second number of each row
' becomes an intensity.
Imports C1.C1Excel
Imports System.IO
Imports System.Text
Partial Public Class PowderFileTypes

   Private Structure fileCIF

      '***** CIF file type
      '   Supports the CIF powder xrd file format
      Dim LStart As Decimal
      Dim LStop As Decimal
      Dim LStep As Decimal
      Dim YValues() As Decimal
      Dim Alpha1 As Single
      Dim Alpha2 As Single
      Dim Ratio As Single 'Alpha2/Alpha1
      Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = PowderFileTypes.ShowErrors.DontShowErr) As Byte
         Try

            Dim numbers() As Decimal
            Dim ok As Boolean = False 'to see if power file is properly defined here.
            Dim fr As System.IO.StreamReader = System.IO.File.OpenText(Fname)
            Dim lin As String
            Dim RawData As String = String.Empty
            lin = fr.ReadLine

            ' The loop stops on a line that is exactly the exptl tag, or after storing a line that
            ' starts with either wavelength tag.
            Do While RTrim(LTrim(lin)) <> "_exptl_radiation_wavelength"
               RawData = String.Concat(RawData, lin, NL)
               If lin.StartsWith("_exptl_radiation_wavelength") Or lin.StartsWith("_diffrn_radiation_wavelength") Then
                  ok = True
               End If
               If ok Then Exit Do
               lin = fr.ReadLine 'some xrd files lack the "_exptl_radiation_wavelength" field so...
            Loop

            ' These values can come only from header text read before the wavelength tag.
            LStep = ReturnFirstValueFromString(RawData, "_pd_proc_2theta_range_increment", HeaderLineEnd)
            LStart = ReturnFirstValueFromString(RawData, "_pd_proc_2theta_range_min", HeaderLineEnd)
            LStop = ReturnFirstValueFromString(RawData, "_pd_proc_2theta_range_max", HeaderLineEnd)
            Alpha1 = CSng(ReturnFirstValueFromString(RawData, "_pd_meas_wavelength_ka1", HeaderLineEnd))
            ' Alpha2 and Ratio are fixed values and are not read from the file.
            Alpha2 = 1.54429F
            Ratio = 0.5F

            Dim sbST As System.Text.StringBuilder = New System.Text.StringBuilder("")
            Dim ll As Int32
            Dim lastPt As Int32 = CInt(CalcHowManyY(LStart, LStop, LStep) + 2)
            ' The loop reads at most lastPt + 1 data lines.
            For ll = 0 To lastPt
               lin = RTrim(LTrim(fr.ReadLine))
               Dim r As Double
               If Double.TryParse(lin, r) Then
                  sbST.Append(CStr(r) & NL)
               Else
                  ll = lastPt
                  lin = lin & fr.ReadToEnd()
                  If Not CutStringIntoDecimals(lin, numbers) Then
                     fr.Close()
                     Return CByte(PowFileErr.UnSpecifiedError)
                  End If
                  Dim i As Int64, k As Int64
                  Dim pairList As New ArrayList
                  Dim j As Integer, pos As Integer

                  ' Example: the numbers 10, 200, 3, 10.02, 210, 4 give the pair list 10, 200,
                  ' 10.02, 210, and then the odd indices give YValues = 200, 210.
                  For i = 0 To UBound(numbers) Step 3
                     For k = i To i + 1
                        pairList.Add(numbers(CInt(k)))
                     Next
                  Next
                  ReDim YValues(pairList.Count \ 2 - 1)

                  pos = 0
                  For j = 1 To pairList.Count Step 2
                     ' When the flag is set, a count of zero or less becomes 1.
                     If Correct0to1counts Then
                        If pairList(j) <= 0 Then
                           YValues(pos) = 1.0D
                        Else
                           YValues(pos) = CDec(pairList(j))
                        End If
                     Else
                        YValues(pos) = CDec(pairList(j))
                     End If

                     pos += 1
                  Next
                  fr.Close()
                  Return CByte(PowFileErr.NoErr)
               End If
            Next

            ' The numeric lines collected above are parsed into YValues here.
            If Not CutStringIntoDecimals(sbST.ToString, YValues) Then fr.Close() : Return CByte(PowFileErr.IDsetButNoArrayWrittenErr)

            fr.Close()

         Catch ex As Exception
            If sh = ShowErrors.ShowErr Then
               MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
            Return CByte(PowFileErr.UnSpecifiedError)
         End Try
         Return CByte(PowFileErr.NoErr)
      End Function

   End Structure
End Class
