''' <summary>
''' Exposes assembly metadata for the running executable through a debugger-hidden Info property
''' that wraps the executing assembly.
''' </summary>
Class Application

    <Global.System.Diagnostics.DebuggerHidden()>
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
