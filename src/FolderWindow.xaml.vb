' Dialog window that lets the user choose a working folder, either typed into the text box or
' picked through a Windows Forms folder browser. OK closes it with a true result only when that
' folder exists.
Imports System.Windows

Public Class FolderWindow
    ''' <summary>
    ''' Reads and writes the text box directly, so the value is whatever was typed, not a checked
    ''' path.
    ''' </summary>
    Public Property workingDir As String
        Get
            Return Me.txtFolderPath.Text
        End Get
        Set(value As String)
            Me.txtFolderPath.Text = value
        End Set
    End Property

    Private Sub btnSelectFolder_Click(sender As Object, e As RoutedEventArgs) Handles btnSelectFolder.Click
        Dim f As New Forms.FolderBrowserDialog
        f.Description = "Please select a location for data files, logos and adverts"

        ' Starting the browser in My Documents is best effort; any failure keeps the browser's
        ' default start location.
        Try
            If My.Computer.FileSystem.SpecialDirectories.MyDocuments IsNot Nothing Then
                f.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
        Catch ex As Exception

        End Try

        ' Cancelling or an empty selection leaves the existing text unchanged.
        If f.ShowDialog = Forms.DialogResult.OK And f.SelectedPath <> "" Then
            Me.txtFolderPath.Text = f.SelectedPath
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Setting DialogResult closes the window; if the directory is missing, the window stays
        ' open for correction.
        If IO.Directory.Exists(Me.workingDir) Then
            Me.DialogResult = True
        Else
            MessageBox.Show("Cannot reach directory or Directory does not" & vbCrLf & "exist, please check and try again", "Error with path", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
End Class
