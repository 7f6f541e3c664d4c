Public Class AboutBox

    ''' <summary>
    ''' The texts are filled here from the program's assembly information, so an instance that is
    ''' never shown already holds them. The assembly is this form's own, so the texts stay the
    ''' program's when another process hosts it (My.Application.Info describes the starting one).
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        With New ApplicationServices.AssemblyInfo(GetType(AboutBox).Assembly)
            AppTitle = .Title
            AppDescription = .Description
            AppVersion = "Version " & .Version.ToString()
            AppCopyright = .Copyright
            AppMoreInfo = .CompanyName
        End With
    End Sub

    ''' <summary>
    ''' The title is shown in bold and in the window caption.
    ''' </summary>
    Public Property AppTitle() As String
        Get
            Return lblTitle.Text
        End Get
        Set(ByVal Value As String)
            lblTitle.Text = Value
            Me.Text = "About " & Value
        End Set
    End Property

    Public Property AppDescription() As String
        Get
            Return lblDescription.Text
        End Get
        Set(ByVal Value As String)
            lblDescription.Text = Value
        End Set
    End Property

    Public Property AppVersion() As String
        Get
            Return lblVersion.Text
        End Get
        Set(ByVal Value As String)
            lblVersion.Text = Value
        End Set
    End Property

    Public Property AppCopyright() As String
        Get
            Return lblCopyright.Text
        End Get
        Set(ByVal Value As String)
            lblCopyright.Text = Value
        End Set
    End Property

    Public Property AppMoreInfo() As String
        Get
            Return lblMoreInfo.Text
        End Get
        Set(ByVal Value As String)
            lblMoreInfo.Text = Value
        End Set
    End Property

End Class
