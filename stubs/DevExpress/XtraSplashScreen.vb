' Stand-in for DevExpress.XtraSplashScreen (shows and closes the wait window of a form).
Imports System.ComponentModel
Imports DevExpress.XtraWaitForm

Namespace DevExpress.XtraSplashScreen

    ''' <summary>Shows a wait form over its parent form, changes its two texts, and closes it.</summary>
    Public Class SplashScreenManager
        Inherits Component
        Private ReadOnly mPadre As Form
        Private ReadOnly mTipo As Type
        Private mForm As WaitForm

        Public Property ClosingDelay As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The fade flags are ignored and ClosingDelay is never read, unlike DevExpress, which
        ''' honours them.
        ''' </summary>
        Public Sub New(parentForm As Form, waitFormType As Type, useFadeIn As Boolean, useFadeOut As Boolean)
            mPadre = parentForm
            mTipo = waitFormType
        End Sub

        Public ReadOnly Property IsSplashFormVisible As Boolean
            Get
                Return mForm IsNot Nothing AndAlso Not mForm.IsDisposed AndAlso mForm.Visible
            End Get
        End Property

        ''' <summary>
        ''' The form is shown on the calling thread, where DevExpress uses a thread of its own; the
        ''' Refresh calls make it paint while the caller stays busy.
        ''' </summary>
        Public Sub ShowWaitForm()
            If IsSplashFormVisible Then Throw New InvalidOperationException("The wait form is already shown.")
            If mTipo IsNot Nothing AndAlso GetType(WaitForm).IsAssignableFrom(mTipo) Then
                mForm = DirectCast(Activator.CreateInstance(mTipo), WaitForm)
            Else
                mForm = New WaitForm
            End If
            mForm.TopMost = True
            mForm.ShowInTaskbar = False
            If mPadre IsNot Nothing AndAlso mPadre.Visible Then
                mForm.StartPosition = FormStartPosition.Manual
                mForm.Location = New Point(mPadre.Left + (mPadre.Width - mForm.Width) \ 2, mPadre.Top + (mPadre.Height - mForm.Height) \ 2)
                mForm.Show(mPadre)
            Else
                mForm.StartPosition = FormStartPosition.CenterScreen
                mForm.Show()
            End If
            mForm.Refresh()
        End Sub

        Public Sub SetWaitFormCaption(caption As String)
            If Not IsSplashFormVisible Then Return
            mForm.SetCaption(caption)
            mForm.Refresh()
        End Sub

        Public Sub SetWaitFormDescription(description As String)
            If Not IsSplashFormVisible Then Return
            mForm.SetDescription(description)
            mForm.Refresh()
        End Sub

        Public Sub CloseWaitForm()
            If mForm Is Nothing Then Return
            If Not mForm.IsDisposed Then
                mForm.Close()
                mForm.Dispose()
            End If
            mForm = Nothing
            If mPadre IsNot Nothing AndAlso Not mPadre.IsDisposed AndAlso mPadre.Visible Then mPadre.Activate()
        End Sub
    End Class

End Namespace
