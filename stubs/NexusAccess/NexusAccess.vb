' STAND-IN, NOT A WORKING HDF5 READER. The NeXus reader (fileNEX) reads its file through the two
' helpers below. No HDF5 package the project can install loads on .NET Framework 4.8 under
' Mono (PureHDF 2.1.2 and 2.2.0 target .NET 6/8 only), so these stand-ins read nothing:
' ReadNexusEntryName leaves the entry name empty and ReadNexusDataset answers False, which makes fileNEX
' return BadDataInHDF. A real implementation keeps the file named in ReadNexusEntryName open for the reads
' that follow, since ReadNexusDataset gets only the dataset name: the program's X or Y field
' name (XHdfPath or YHdfPath) followed directly by the entry name.
Partial Public Class PowderFileTypes

    ''' <summary>Puts the name of the file's NeXus entry into entry (capacity: the room given).</summary>
    Private Shared Sub ReadNexusEntryName(ByVal fileName As String, ByVal entry As System.Text.StringBuilder, ByVal capacity As Integer)
    End Sub

    ''' <summary>Reads the named dataset into values; True when it was read.</summary>
    Private Shared Function ReadNexusDataset(ByVal datasetPath As String, ByRef values() As Decimal) As Boolean
        Return False
    End Function

End Class
