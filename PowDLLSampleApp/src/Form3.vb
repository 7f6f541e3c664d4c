Public Class Form3

    ''' <summary>
    ''' No update source is known, so this only shows the versions that are running and contacts
    ''' nothing.
    ''' </summary>
    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblAppVersion.Text = GetType(Form3).Assembly.GetName().Name & ": " & GetType(Form3).Assembly.GetName().Version.ToString()
        lblDllVersion.Text = "PowDLL.dll: " & GetType(PowDLL.PowderFileTypes).Assembly.GetName().Version.ToString()
    End Sub
End Class
