Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend Class MyApplication
        
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = (Array.IndexOf(Environment.GetCommandLineArgs(), "--smoke-test") < 0 AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), "--review-demo") < 0 AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), "--import-cloud-configuration") < 0 AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), "--visual-audit") < 0 AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), "--help-audit") < 0 AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), "--help") < 0)
            Me.EnableVisualStyles = true
            Me.SaveMySettingsOnExit = true
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub
        
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PELBETOR.Form1
        End Sub
        
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Protected Overrides Function OnInitialize(commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Me.MinimumSplashScreenDisplayTime = 0
            Return MyBase.OnInitialize(commandLineArgs)
        End Function
    End Class
End Namespace
