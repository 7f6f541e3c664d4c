Partial Public Class PowderFileTypes
    ''' <summary>
    ''' Stores the default K-alpha values in the user's settings under this library's name. The
    ''' wavelength prompt of SetValues makes a typed value the new default; this keeps it.
    ''' </summary>
    Private Shared Sub SaveSettings()
        Dim appName As String = GetType(PowderFileTypes).Assembly.GetName().Name
        SaveSetting(appName, "Settings", "KAlpha1", CStr(DefaultAlpha1))
        SaveSetting(appName, "Settings", "KAlpha2", CStr(DefaultAlpha2))
        SaveSetting(appName, "Settings", "Ratio", CStr(DefaultRatio))
    End Sub
End Class
