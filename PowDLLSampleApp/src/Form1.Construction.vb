Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Field initializers run before the constructor body, so these objects already exist when
    ''' InitializeComponent runs.
    ''' </summary>
    Dim powderFiles As New PowDLL.PowderFileTypes
    Dim _dataLibrary As New PowDLL.dataLib

    ''' <summary>
    ''' Only builds the path under the user's temp directory; CombinePath does not create the
    ''' folder.
    ''' </summary>
    Dim tempFolder As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "PowDLL_temp")
    Dim _settings As New CSettings(True)
    ''' <summary>
    ''' Starting folder value is the root of drive C until changed.
    ''' </summary>
    Dim OPDInitialDir As String = "C:\"

    ''' <summary>
    ''' WithEvents controls stay Nothing until InitializeComponent assigns them, and their Handles
    ''' clauses attach only on that assignment.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing when the designer added no components, so the check avoids a null
        ' call. Managed parts are released only when disposing is True, not from the finalizer.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths so the base form still releases its window handle.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

End Class
