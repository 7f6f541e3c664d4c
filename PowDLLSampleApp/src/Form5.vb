' A small dialog edits the two values Form1 keeps in xHDF and yHDF. On load it copies them into
' two text boxes and docks itself beside the main window, and OK writes the edited text back
' before closing. Every close, whether by OK, Cancel or the window frame, unchecks MenuItem11 on
' the main form.
Imports System.ComponentModel
Public Class Form5

#Region " Global reference "
    Private Shared m_GlobalForm As Form5
    Public Shared Property GlobalForm() As Form5
        Get
            ' A new instance is made when none exists or the previous one was disposed, since a
            ' closed form cannot be shown again.
            If m_GlobalForm Is Nothing OrElse m_GlobalForm.IsDisposed Then
                m_GlobalForm = New Form5
            End If
            Return m_GlobalForm
        End Get
        Set(ByVal Value As Form5)
            m_GlobalForm = Value
        End Set
    End Property
#End Region


    Private Sub Form5_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Form1.GlobalForm.MenuItem11.Checked = False
    End Sub

    Private Sub btnNexCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNexCancel.Click
        Me.Close()
    End Sub

    Private Sub btnNexOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNexOK.Click
        Form1.xHDF = txtNexX.Text
        Form1.yHDF = txtNexY.Text
        Me.Close()
    End Sub

    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim screenX As Integer = Screen.PrimaryScreen.WorkingArea.Width

        ' With the main form at Left 100, Width 600, this form 300 wide and a 1280-wide work area,
        ' 1000 < 1280 puts this form at Left 700; otherwise it goes to the left side.
        If Form1.GlobalForm.Left + Form1.GlobalForm.Width + Me.Width < screenX Then
            Me.Left = Form1.GlobalForm.Left + Form1.GlobalForm.Width
            Me.Top = Form1.GlobalForm.Top
        Else
            Me.Left = Form1.GlobalForm.Left - Me.Width
            Me.Top = Form1.GlobalForm.Top
        End If

        txtNexX.Text = Form1.xHDF
        txtNexY.Text = Form1.yHDF

        LinkLabel1.Links.Add(0, 16, "http://www.hdfgroup.org/ftp/HDF/HDF_Current/src/unpacked/COPYING")

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The link data is started through the shell, so its default handler opens it.
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString())
    End Sub
End Class
