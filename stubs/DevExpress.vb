' Stand-in for DevExpress's wait form and splash screen manager: shows the wait form on the calling thread,
' with its description, and closes it.
Namespace DevExpress.XtraWaitForm
    Public Class WaitForm
        Inherits Form
        Private ReadOnly Description As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

        Public Sub New()
            Controls.Add(Description)
        End Sub

        Public Sub SetDescription(Text As String)
            Description.Text = Text
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraSplashScreen
    Public Class SplashScreenManager
        Public Shared Property [Default] As SplashScreenManager
        Private ReadOnly WaitForm As XtraWaitForm.WaitForm

        Private Sub New(WaitForm As XtraWaitForm.WaitForm)
            Me.WaitForm = WaitForm
        End Sub

        ''' <summary>
        ''' The parent, fade flags and ThrowExceptionIfAlreadyOpened are ignored here, so a repeat
        ''' call just replaces Default, where DevExpress throws if asked to and a form is already
        ''' open.
        ''' </summary>
        Public Shared Sub ShowForm(ParentForm As Form, FormType As Type, UseFadeIn As Boolean, UseFadeOut As Boolean, ThrowExceptionIfAlreadyOpened As Boolean)
            [Default] = New SplashScreenManager(Activator.CreateInstance(FormType))
            [Default].ShowWaitForm()
        End Sub

        Public ReadOnly Property IsSplashFormVisible As Boolean
            Get
                Return WaitForm.Visible
            End Get
        End Property

        Public Sub ShowWaitForm()
            WaitForm.Show()
            Application.DoEvents()
        End Sub

        Public Sub SetWaitFormDescription(Description As String)
            WaitForm.SetDescription(Description)
            Application.DoEvents()
        End Sub

        Public Sub CloseWaitForm()
            WaitForm.Close()
        End Sub
    End Class
End Namespace
