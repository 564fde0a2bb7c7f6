' A status window that closes itself as soon as it loads.
Imports System.Windows

Public Class StatusWindow


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Close()
    End Sub
End Class
