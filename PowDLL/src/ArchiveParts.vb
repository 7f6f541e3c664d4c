''' <summary>Helper of the BRML reader's second layout.</summary>
Friend NotInheritable Class ArchiveParts
    ''' <summary>
    ''' Unpacks the archive into folder and returns how many files it held: the upper bound of the
    ''' reader's loop over the numbered parts in that folder.
    ''' </summary>
    Public Shared Function ExtractAll(ByVal archive As String, ByVal source As String, ByVal folder As String) As Integer
        Dim count As Integer = 0
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(archive)
            For Each e As Ionic.Zip.ZipEntry In zip
                If Not e.IsDirectory Then
                    e.Extract(folder, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                    count += 1
                End If
            Next
        End Using
        Return count
    End Function
End Class
