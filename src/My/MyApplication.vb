Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            ' Windows authentication, several running copies allowed, visual styles on, settings
            ' saved on exit, and the application ends when its main form closes.
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            ' frmMain is the startup form whose closing ends the application.
            Me.MainForm = Global.CalsaVel.My.MyProject.Forms.frmMain
        End Sub
    End Class
End Namespace
