Imports System.IO
Imports Singletons

Partial Public Class PowderFileTypes

  ''' <summary>
  ''' Holds one loaded pattern: the angle range and step, the intensities, and the wavelength
  ''' values.
  ''' </summary>
  Private Structure fileGSA
    Dim LStart, LStop, LStep As Decimal
    Dim Y() As Decimal
    Dim Alpha1, Alpha2, Ratio As Single

    'READ intensity data from a GSA formated file.

    Public Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As ShowErrors = ShowErrors.DontShowErr) As Byte
      Try
        Dim myReader As StreamReader = IO.File.OpenText(Fname)
        Dim s As String = myReader.ReadLine  'start
        ' The first two header lines are joined so that both can be searched for the start and
        ' step numbers.
        s = s & myReader.ReadLine   'instname instrument amd file name
        LStart = ReturnFirstValueFromString(s, StringBlobReader.ReadString(13375), ChrW(NumericBlobReader.ReadInt32(19600))) / CDec(NumericBlobReader.ReadInt32(19604))
        LStep = ReturnFirstValueFromString(s, StringBlobReader.ReadString(13375), ChrW(NumericBlobReader.ReadInt32(19608))) / CDec(NumericBlobReader.ReadInt32(19612))
        Alpha1 = NumericBlobReader.ReadSingle(19616)
        Alpha2 = NumericBlobReader.ReadSingle(19620)
        Ratio = NumericBlobReader.ReadSingle(19624)

        ' Intensities are read starting from the line after the header.
        s = myReader.ReadLine
        'Read the array values one per line  (eg 13.12800)
        If Not CutStringIntoDecimals(s, Y) Then
          myReader.Close()
          FromFileToObject = LoadResults.FailedSelf
          Return FromFileToObject
        End If
        Dim ln As Long
        Dim OneCol = New ArrayList
        ' Values are copied into a list and Y is then resized to fit the count, so Y has no unused
        ' slots.
        For ln = NumericBlobReader.ReadInt32(19636) To UBound(Y, NumericBlobReader.ReadInt32(19632)) Step NumericBlobReader.ReadInt32(19640)
          OneCol.Add(Y(ln))  'is iterative resizing any worse than using RedimPreserve in regular bit chunks?
        Next
        Dim nl As Integer = OneCol.Count
        ReDim Y(nl - NumericBlobReader.ReadInt32(19644))
        Dim t As Integer
        Dim w As Integer = NumericBlobReader.ReadInt32(19652)
        For t = NumericBlobReader.ReadInt32(19660) To OneCol.Count - NumericBlobReader.ReadInt32(19656) Step NumericBlobReader.ReadInt32(19696)
          If Correct0to1counts Then
            If OneCol.Item(t) = NumericBlobReader.ReadInt32(19664) Then
              Y(w) = New Decimal(NumericBlobReader.ReadInt32(19672), NumericBlobReader.ReadInt32(19676), NumericBlobReader.ReadInt32(19680), NumericBlobReader.ReadInt32(19684) <> 0, CByte(NumericBlobReader.ReadInt32(19688)))
            Else
              '???bad problem with this is that removes the extra numbers put in the file for a check 
              Y(w) = CDec(OneCol.Item(t))
            End If
          Else
            Y(w) = CDec(OneCol.Item(t))
          End If
          w += NumericBlobReader.ReadInt32(19692)
        Next  'test for no more data

        ' The end angle is the last index times the step plus the start. For example, start 5,
        ' step 0.02 and 1001 points give 1000 × 0.02 + 5 = 25.
        LStop = (CDec(Y.GetUpperBound(NumericBlobReader.ReadInt32(19700))) * LStep) + LStart
        myReader.Close()

      Catch ex As Exception
        ' The message box appears only when the caller asks for it. The result is FailedSelf
        ' either way.
        If sh = ShowErrors.ShowErr Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        FromFileToObject = LoadResults.FailedSelf
        Return FromFileToObject
      End Try
      FromFileToObject = LoadResults.LoadedSelf
    End Function

  End Structure

End Class
