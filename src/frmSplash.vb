''' <summary>
''' Shows a splash screen whose timer advances a progress bar until the shared MyProgress count
''' reaches 100, then calls ConnectDatabase(1). On success it opens the restore-option form, and on
''' failure it opens frmDSN. Clicking the splash skips the wait, but a successful connection then
''' goes to the login form instead.
''' </summary>
Public Class frmSplash

    Dim MyProgress As Integer

    Private Sub frmSplash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        'Disable Progress Bar on Click
        ProgressBar1.Visible = False
        Timer1.Enabled = False

        If ConnectDatabase(1) = True Then
            Me.Dispose(False)
            LoginForm.Show()
        Else
            Timer1.Enabled = False
            Me.Dispose(False)
            frmDSN.Show()

        End If

    End Sub

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load        'Set Background Display Picture for Splash Screen
        Try
            ' A missing or unreadable splash image is ignored, and the form keeps its default
            ' background.
            Me.BackgroundImage = System.Drawing.Image.FromFile(Application.StartupPath & "\Images\SplashScreen.jpg")
        Catch ex As Exception

        End Try
     
        ProgressBar1.Style = ProgressBarStyle.Blocks
        'Set Progress Bar Style to block
        ProgressBar1.Step = 2
        'Set Step size of progress bar
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The value is set before the increment, so the tick that moves MyProgress from 99 to 100
        ' leaves the bar at 99.
        ProgressBar1.Value = MyProgress    'Set Value of Progress Bar
        If MyProgress < 100 Then
            MyProgress = MyProgress + 1
        End If
        ' The timer is stopped before connecting so that later ticks cannot repeat the connection
        ' attempt and navigation.
        If MyProgress = 100 Then
            ProgressBar1.Visible = False
            Timer1.Enabled = False

            If ConnectDatabase(1) = True Then
                Me.Dispose(False)
                frmRestoreDBOption.Show()
            Else
                Timer1.Enabled = False
                Me.Dispose(False)
                frmDSN.Show()

            End If

        End If

    End Sub

End Class
