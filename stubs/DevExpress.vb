' Stand-in for DevExpress's splash screen manager: shows the wait form on the calling thread, with its
' description as the form's caption, and closes it.
Namespace DevExpress.XtraSplashScreen
    Public Class SplashScreenManager
        Public Shared Property [Default] As SplashScreenManager
        Private ReadOnly WaitForm As Form

        Private Sub New(WaitForm As Form)
            Me.WaitForm = WaitForm
        End Sub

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
            WaitForm.Text = Description
            Application.DoEvents()
        End Sub

        Public Sub CloseWaitForm()
            WaitForm.Close()
        End Sub
    End Class
End Namespace
