' Displays a powder diffraction chart and turns the cursor position into 2-theta, counts and
' d-spacing readouts in the status bar. The d value comes from Bragg's law, using the anode
' wavelength picked from the anode menu: the anode handlers write AnodeWL and AnodeSymbol, and the
' mouse-move handler reads them. Clicking a line highlights that series and restores the previous
' one's colour. The Startup.ShowChartProperties flag decides whether the property-grid panel
' appears on load, and the menu toggle saves changes back to it. One shared instance is handed out
' through GlobalForm.
Option Strict Off
Option Explicit On 

Imports System.IO
Imports System.Math
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Chart

Public Class Form2

#Region "   VARIABLES   "
    ''' <summary>
    ''' AnodeWL and AnodeSymbol must describe the same anode. Each anode menu handler sets both, and
    ''' d-spacing readouts come out in the same unit as AnodeWL.
    ''' </summary>
    Dim AnodeWL As Single = PowDLL.PowderDFile.CuKa1
    Dim AnodeSymbol As String = "Cu"
    ''' <summary>
    ''' A value of -1 means no series is highlighted. Any other value is the series index, also used
    ''' to look up its restore colour in clrs.
    ''' </summary>
    Dim selectedIndex As Integer = -1
    ''' <summary>
    ''' Restore colours for series indices 0 to 3, read as clrs(selectedIndex) when a highlight
    ''' moves to another line.
    ''' </summary>
    Dim clrs() As Color = {Color.Blue, Color.DarkGreen, Color.Brown, Color.BlueViolet}
    Dim selectionColor As Color = Color.Red
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "   FUNCTIONS   "

    ''' <summary>
    ''' A new Form2 is created when none exists or the previous one was disposed by closing, so
    ''' callers always get an instance they can show.
    ''' </summary>
    Public Shared Property GlobalForm() As Form2
        Get
            If (m_GlobalForm Is Nothing OrElse m_GlobalForm.IsDisposed) Then
                m_GlobalForm = New Form2()
            End If
            Return m_GlobalForm
        End Get
        Set(ByVal Value As Form2)
            m_GlobalForm = Value
        End Set
    End Property

    ''' <summary>
    ''' Stretches the tab panel and grid to full client height and fits the chart into the width to
    ''' the right of the tab panel. The resize handlers and the panel toggles call it again.
    ''' </summary>
    Private Sub _sizeControls()
        tabForm2.Height = Me.ClientSize.Height
        propertyGrid1.Height = Me.ClientSize.Height
        C1Chart1.Left = tabForm2.Width
        C1Chart1.Height = Me.ClientSize.Height
        C1Chart1.Width = Me.ClientSize.Width - C1Chart1.Left
    End Sub

    Private Shared m_GlobalForm As Form2
    ''' <summary>
    ''' Makes the grid re-read the chart's properties after they are changed from code, such as
    ''' loading a file or toggling anti-aliasing.
    ''' </summary>
    Public Sub doRefresh()
        ' hack to make property grid show latest values
        propertyGrid1.Refresh()
    End Sub
    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Keeps Form1's MenuItem12 check in step with this window closing.
        Form1.GlobalForm.MenuItem12.Checked = False
    End Sub

    Private Sub C1Chart1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1Chart1.Click

        ' Highlighting only applies when the chart has at least two series; with fewer, a click
        ' does nothing.
        If (C1Chart1.ChartGroups(0).ChartData.SeriesList.Count < 2) Then
            Exit Sub
        End If
        ' Click events carry no coordinates, so the screen mouse position is read here and
        ' converted to chart client coordinates below.
        Dim curPt As Point = Control.MousePosition

        Try

            curPt = Me.C1Chart1.PointToClient(curPt)
            Dim si As Integer = -1
            Dim di As Integer = -1
            ' thickness of all lines is 1

            ' reset what's highlighted
            If C1Chart1.ChartGroups(0).CoordToSeriesIndex(curPt.X, curPt.Y, C1.Win.C1Chart.PlotElementEnum.Lines, si, di) Then
                ' Hits where di is above 3 are ignored, and so are clicks on the series already
                ' highlighted, which therefore stays highlighted.
                If Not (di > 3 OrElse si = selectedIndex) Then
                    ' Puts the previous series back to its own colour from clrs before the new one
                    ' is marked.
                    If Not selectedIndex = -1 Then
                        Dim prev As ChartDataSeries = C1Chart1.ChartGroups(0).ChartData(selectedIndex)
                        prev.LineStyle.Color = clrs(selectedIndex)
                        prev.LineStyle.Thickness = 1
                    End If
                    selectedIndex = si
                    If Not selectedIndex = -1 Then
                        ' set line color of newly selected to color selectionColor
                        Dim cds As ChartDataSeries = C1Chart1.ChartGroups(0).ChartData(selectedIndex)
                        cds.LineStyle.Color = Me.selectionColor
                        cds.LineStyle.Thickness = 1
                    End If
                    ' show the legend entry for the highlighted line in the status bar
                    If selectedIndex < 0 Then
                        Me.StatusBar1.Panels(4).Text = ""
                    Else
                        ' Status panel 4 shows the label of the highlighted series.
                        Me.StatusBar1.Panels(4).Text = C1Chart1.ChartGroups(0).ChartData(selectedIndex).Label
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception from the hit test or the series lookups is shown to the user and not
            ' passed on.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub C1Chart1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C1Chart1.MouseDown
        Select Case e.Button

            ' A right click switches both axes back to automatic limits, undoing any manual axis
            ' range.
            Case MouseButtons.Right

                With C1Chart1.ChartArea
                    .AxisX.AutoMax = True
                    .AxisX.AutoMin = True
                    .AxisY.AutoMax = True
                    .AxisY.AutoMin = True
                End With

        End Select
    End Sub
    Private Sub c1Chart1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles C1Chart1.MouseMove
        Dim X As Single = -1
        Dim Y As Single = -1
        ' Converts pixel coordinates to data coordinates. If the conversion fails, the status bar
        ' keeps its last text.
        If Not C1Chart1.ChartGroups(0).CoordToDataCoord(e.X, e.Y, X, Y) Then Return
        ' Readouts are shown only while the point lies strictly inside the current axis ranges; X
        ' is 2-theta and Y is counts.
        If (((X > C1Chart1.ChartArea.AxisX.Min) And (X < C1Chart1.ChartArea.AxisX.Max)) And ((Y < C1Chart1.ChartArea.AxisY.Max) And (Y > C1Chart1.ChartArea.AxisY.Min))) Then
            Me.Cursor = Cursors.Cross
            ' Half the 2-theta value is scaled by DTR so Sin, which takes radians, gets theta. For
            ' example, X = 60 gives 30 degrees, sin = 0.5, and with AnodeWL = 2.28962 the d shown
            ' is 2.28962 / (2 * 0.5) = 2.28962.
            Dim halftheta As Single = X / 2 * PowDLL.PowderDFile.DTR

            With StatusBar1
                .Panels(2).Text = "Counts: " + Round(Y).ToString
                .Panels(1).Text = "2-Theta: " + Round(X, 3).ToString
                .Panels(0).Text = "d: " + Round(AnodeWL / (2 * Sin(halftheta)), 6).ToString
                .Panels(3).Text = AnodeSymbol
            End With

            Exit Sub
        Else
            ' Outside the plot area the readouts are cleared, but the anode symbol stays visible.
            Me.Cursor = Cursors.Default
            With StatusBar1
                .Panels(2).Text = "Counts: "
                .Panels(1).Text = "2-Theta: "
                .Panels(0).Text = "d: "
                .Panels(3).Text = AnodeSymbol
            End With
        End If
    End Sub
    Private Sub Form2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xResolution As Integer
        xResolution = Screen.PrimaryScreen.WorkingArea.Width
        ' Puts this form just right of Form1 when it fits within the primary screen's working-area
        ' width; otherwise it goes to Form1's left, top-aligned.
        If (Form1.GlobalForm.Left + Form1.GlobalForm.Width + Me.Width) < xResolution Then
            Me.Left = Form1.GlobalForm.Left + Form1.GlobalForm.Width
            Me.Top = Form1.GlobalForm.Top
        Else
            Me.Left = Form1.GlobalForm.Left - Me.Width
            Me.Top = Form1.GlobalForm.Top
        End If
        ' The grid edits the live chart object, so changes made in it show at once.
        propertyGrid1.SelectedObject = C1Chart1
        propertyGrid1.Text = C1Chart1.Name
        C1Chart1.Top = 0
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
        ' Applies the saved panel preference with the same steps MenuItem12_Click uses, so the
        ' menu check matches the layout.
        If Startup.ShowChartProperties Then
            MenuItem12.Checked = True
            Me.C1Chart1.Dock = DockStyle.None
            Me.tabForm2.Visible = True
            Me.Splitter1.Visible = True
            _sizeControls()

        Else
            MenuItem12.Checked = False
            Me.C1Chart1.Dock = DockStyle.Fill
            Me.tabForm2.Visible = False
            Me.Splitter1.Visible = False
            _sizeControls()
        End If
        Me.C1Chart1.UseAntiAlias = True
        ' Marked checked to match the anti-aliasing enabled just above, because MenuItem13_Click
        ' decides what to do from the check state.
        MenuItem13.Checked = True
    End Sub
    Private Sub Form2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        _sizeControls()
    End Sub

    ''' <summary>
    ''' Flips between a full-window chart and the chart beside the property panel. The choice is
    ''' stored in Startup.ShowChartProperties so the next Load starts the same way.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        If MenuItem12.Checked Then
            MenuItem12.Checked = False
            Me.C1Chart1.Dock = DockStyle.Fill
            Me.tabForm2.Visible = False
            Me.Splitter1.Visible = False
            _sizeControls()
            Startup.ShowChartProperties = False

        ElseIf Not MenuItem12.Checked Then
            MenuItem12.Checked = True
            Me.C1Chart1.Dock = DockStyle.None
            Me.tabForm2.Visible = True
            Me.Splitter1.Visible = True
            _sizeControls()
            Startup.ShowChartProperties = True

        End If

    End Sub
    ''' <summary>
    ''' Replaces the chart's settings and data from a chart2dxml file. The grid is refreshed even
    ''' when the dialog is cancelled.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Dim oDlg As New OpenFileDialog
        oDlg.DefaultExt = "chart2dxml"
        oDlg.FileName = "chart1"
        oDlg.Filter = "Chart files(*.chart2dxml)|*.chart2dxml|All files (*.*)|*.*"
        If oDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.C1Chart1.LoadChartFromFile(oDlg.FileName)
        End If
        doRefresh()
    End Sub

    ''' <summary>
    ''' Writes the chart's current state to a chart2dxml file that MenuItem2_Click can load later.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click

        Dim oDlg As New SaveFileDialog
        oDlg.DefaultExt = "chart2dxml"
        oDlg.FileName = "chart1"
        oDlg.Filter = "Chart files(*.chart2dxml)|*.chart2dxml|All files (*.*)|*.*"
        If oDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.C1Chart1.SaveChartToFile(oDlg.FileName)
        End If
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        saveImageAs()

    End Sub
    ''' <summary>
    ''' Nothing is written when the chart is hidden, even if the user confirms the dialog.
    ''' </summary>
    Public Sub saveImageAs()
        Dim oDlg As New SaveFileDialog
        oDlg.Filter = "Bitmap (*.bmp)|*.bmp|EMF Enhanced Metafile Format (*.emf)|*.emf|Graphics Interchange Format (*.gif)|*.gif|Joint Photographic Experts Group (*.jpg)|*.jpg|W3C Portable Network Graphics (*.png)|*.png"
        oDlg.DefaultExt = "bmp"
        oDlg.FileName = "image1"

        oDlg.OverwritePrompt = True                '         Prompts the user if a file with the same name already exists. 
        oDlg.CheckPathExists = True
        oDlg.RestoreDirectory = False
        oDlg.ValidateNames = True

        If oDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso C1Chart1.Visible Then
            Me.C1Chart1.SaveImage(oDlg.FileName, getImageFormatFromDlg(oDlg.FilterIndex))
        End If
    End Sub
    ''' <summary>
    ''' index is the dialog's 1-based FilterIndex and follows the order of the filter string in
    ''' saveImageAs. Any other value falls back to Bmp.
    ''' </summary>
    Private Function getImageFormatFromDlg(ByVal index As Integer) As System.Drawing.Imaging.ImageFormat
        Dim imgFmt As System.Drawing.Imaging.ImageFormat
        Select Case (index)
            Case 1
                imgFmt = System.Drawing.Imaging.ImageFormat.Bmp
            Case 2
                imgFmt = System.Drawing.Imaging.ImageFormat.Emf
            Case 3
                imgFmt = System.Drawing.Imaging.ImageFormat.Gif
            Case 4
                imgFmt = System.Drawing.Imaging.ImageFormat.Jpeg
            Case 5
                imgFmt = System.Drawing.Imaging.ImageFormat.Png
            Case Else
                imgFmt = System.Drawing.Imaging.ImageFormat.Bmp
        End Select
        Return imgFmt
    End Function
    ''' <summary>
    ''' Toggles anti-aliased drawing; the check state reflects whether anti-aliasing is currently
    ''' on.
    ''' </summary>
    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        If Not MenuItem13.Checked Then
            MenuItem13.Checked = True
            C1Chart1.UseAntiAlias = True
            doRefresh()
        ElseIf MenuItem13.Checked Then
            MenuItem13.Checked = False
            C1Chart1.UseAntiAlias = False
            doRefresh()
        End If
    End Sub

    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        ' Opens page setup for later chart printing.
        C1Chart1.PageSetup()
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        C1Chart1.PrintChart()
    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        ' Prints the chart scaled to the largest size the page allows.
        C1Chart1.PrintChart(PrintScaleEnum.ScaleToMax)
    End Sub

    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        ' Prints the chart scaled to fit within the page.
        C1Chart1.PrintChart(PrintScaleEnum.ScaleToFit)
    End Sub
    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        Me.Close()
    End Sub

    Private Sub tabForm2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabForm2.Resize
        _sizeControls()
    End Sub

    ''' <summary>
    ''' Clears all eight anode checks, so each anode handler leaves only its own item checked.
    ''' </summary>
    Private Sub UncheckAnode()
        mnuCu.Checked = False
        mnuCr.Checked = False
        mnuFe.Checked = False
        mnuCo.Checked = False
        mnuNi.Checked = False
        mnuMo.Checked = False
        mnuAg.Checked = False
        mnuW.Checked = False
    End Sub
    ''' <summary>
    ''' Each anode handler sets the wavelength and symbol together. The symbol panel updates at
    ''' once, and d readouts change on the next mouse move.
    ''' </summary>
    Private Sub mnuCu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCu.Click
        UncheckAnode()
        mnuCu.Checked = True
        AnodeWL = PowDLL.PowderDFile.CuKa1
        AnodeSymbol = "Cu"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuCr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCr.Click
        UncheckAnode()
        mnuCr.Checked = True
        ' The wavelength used for this anode in the d-spacing formula.
        AnodeWL = 2.28962
        AnodeSymbol = "Cr"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuFe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFe.Click
        UncheckAnode()
        mnuFe.Checked = True
        AnodeWL = 1.93597
        AnodeSymbol = "Fe"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuCo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCo.Click
        UncheckAnode()
        mnuCo.Checked = True
        AnodeWL = 1.78892
        AnodeSymbol = "Co"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuNi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNi.Click
        UncheckAnode()
        mnuNi.Checked = True
        AnodeWL = 1.65784
        AnodeSymbol = "Ni"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub


    Private Sub mnuMo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMo.Click
        UncheckAnode()
        mnuMo.Checked = True
        AnodeWL = 0.70962
        AnodeSymbol = "Mo"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuAg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAg.Click
        UncheckAnode()
        mnuAg.Checked = True
        AnodeWL = 0.559363
        AnodeSymbol = "Ag"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

    Private Sub mnuW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuW.Click
        UncheckAnode()
        mnuW.Checked = True
        AnodeWL = 0.208992
        AnodeSymbol = "W"
        StatusBar1.Panels.Item(3).Text = AnodeSymbol
    End Sub

#End Region

End Class
