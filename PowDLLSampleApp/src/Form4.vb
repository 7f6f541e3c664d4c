''' <summary>
''' Dialog for the two factors that Form1 keeps as ChannelA and ChannelB. It is reached through a
''' single shared instance, and that instance is rebuilt once disposed. On load it docks beside
''' Form1 and shows the current factors. OK writes them back, and closing unticks Form1's
''' MenuItem16.
''' </summary>
Public Class Form4

#Region " Global reference "
    Private Shared m_GlobalForm As Form4
    Public Shared Property GlobalForm() As Form4
        Get
            ' A disposed form cannot be shown again, so the next access builds a new one.
            If m_GlobalForm Is Nothing OrElse m_GlobalForm.IsDisposed Then
                m_GlobalForm = New Form4
            End If
            Return m_GlobalForm
        End Get
        Set(ByVal Value As Form4)
            m_GlobalForm = Value
        End Set
    End Property
#End Region


    Private Sub Form4_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Form1.GlobalForm.MenuItem16.Checked = False
    End Sub

    Private Sub btnEdxCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdxCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores the factors of energy = channel * A + B, which the batch conversion of edx and cin
    ''' files passes to the library.
    ''' </summary>
    Private Sub btnEdxOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdxOK.Click
        Try
            ' Text is converted on assignment, so if B is not a number, A may already be stored;
            ' Close is then skipped and the form stays open.
            Form1.ChannelA = txtEdxA.Text
            Form1.ChannelB = txtEdxB.Text
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim screenX As Integer = Screen.PrimaryScreen.WorkingArea.Width

        ' Example: Form1 Left 100, Width 600, this Width 300 on a 1280 screen gives 1000 < 1280,
        ' so Left becomes 700.
        If Form1.GlobalForm.Left + Form1.GlobalForm.Width + Me.Width < screenX Then
            Me.Left = Form1.GlobalForm.Left + Form1.GlobalForm.Width
            Me.Top = Form1.GlobalForm.Top
        Else
            Me.Left = Form1.GlobalForm.Left - Me.Width
            Me.Top = Form1.GlobalForm.Top
        End If

        txtEdxA.Text = Form1.ChannelA.ToString()
        txtEdxB.Text = Form1.ChannelB.ToString()

    End Sub
End Class
