' Wraps the Win32 OpenFileDialog to pick one file or several files, setting the filter, the start
' folder and the title, and returns the chosen path or paths.
Imports System.Windows
Imports Microsoft.Win32
Module Dlg
    Public Function dlgOpen(ByRef Titulek As String, ByVal flt As String, ByRef cesta As String) As String
        Dim oDlg As New OpenFileDialog With {.Filter = flt, .InitialDirectory = cesta, .Title = Titulek}
        ' The dialog result is not checked, so the caller must tell a cancel from a choice by the
        ' returned value.
        oDlg.ShowDialog()
        Return oDlg.FileName
    End Function

    Public Function dlgOpenMulti(ByRef Titulek As String, ByVal flt As String, ByRef cesta As String) As String()
        Dim oDlg As New OpenFileDialog With {.Filter = flt, .InitialDirectory = cesta, .Title = Titulek, .Multiselect = True}
        oDlg.ShowDialog()
        Return oDlg.FileNames
    End Function
End Module
