Namespace My
    Partial Friend Class MyApplication
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ' AddUser is the main form; "testbind" on the command line opens testbind instead.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            If Me.CommandLineArgs.Contains("testbind") Then Me.MainForm = Global.WindowsApplication2.testbind Else Me.MainForm = Global.WindowsApplication2.AddUser
        End Sub
    End Class
End Namespace
