''' <summary>
''' Entry point turns on visual styles, then runs Form1 as the main window.
''' </summary>
Public Module Startup
    Public ShowChartProperties As Boolean = False
    <STAThread()> _
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New Form1())
    End Sub
End Module
