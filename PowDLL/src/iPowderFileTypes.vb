''' <summary>The reader contract: load a file into the structure's own fields.</summary>
Public Interface iPowderFileTypes
    Function FromFileToObject(ByVal Fname As String, Optional ByVal sh As PowderFileTypes.ShowErrors = PowderFileTypes.ShowErrors.DontShowErr) As Byte
End Interface
