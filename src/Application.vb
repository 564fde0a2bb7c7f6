' Extends the WPF application class with an Info property that exposes the running assembly's
' metadata through the Visual Basic AssemblyInfo helper.
Imports System
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Markup
Partial Public Class Application
    Inherits System.Windows.Application

    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            ' A new AssemblyInfo is built on every read.
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
