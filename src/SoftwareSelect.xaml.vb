' A dialog for choosing one source system from radio buttons; OK closes it with DialogResult True
' and Cancel with False, and the caller then reads the four Boolean properties. An unset IsChecked
' value converts to False.
Imports System.Windows

Public Class SoftwareSelect
    ReadOnly Property live As Boolean
        Get
            Return radLive.IsChecked
        End Get
    End Property
    ReadOnly Property winman As Boolean
        Get
            Return radWinman.IsChecked
        End Get
    End Property
    ReadOnly Property alto As Boolean
        Get
            Return radAlto.IsChecked
        End Get
    End Property

    ReadOnly Property jupix As Boolean
        Get
            Return radJupix.IsChecked
        End Get
    End Property
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        DialogResult = True
    End Sub
End Class
