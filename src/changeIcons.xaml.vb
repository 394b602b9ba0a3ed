' A dialog that lets the user replace the beds, baths and reception icons with PNG files of their
' own, or remove them to bring back the built-in pictures. A chosen file is copied to the path
' from CustomIconPath and shown from there. On load, SetCustomIcons shows any copies that already
' exist. Each Delete button is enabled while its custom file is in place, and it is disabled again
' once that file is deleted.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.Deployment.Application
Partial Public Class ChangeIcons


    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        ' Setting DialogResult on a window opened with ShowDialog also closes it.
        DialogResult = True
    End Sub

    Public Shared Sub SetLogo(img As System.Windows.Controls.Image, filename As String)
        Dim bmi As New BitmapImage()
        bmi.BeginInit()
        ' OnLoad reads the whole file during EndInit, so the file is not held open and can later
        ' be overwritten or deleted.
        bmi.CacheOption = BitmapCacheOption.OnLoad
        ' Without this, a file overwritten under the same path could still show the old cached
        ' picture.
        bmi.CreateOptions = BitmapCreateOptions.IgnoreImageCache
        ' The Uri(String) constructor needs an absolute path and throws on a relative one.
        bmi.UriSource = New Uri(filename)
        bmi.EndInit()
        img.Source = bmi
    End Sub


    Public Sub SelectLogo(img As System.Windows.Controls.Image, btn As System.Windows.Controls.Button, imgName As String)
        ' This is the WinForms dialog, so its result is compared with Forms.DialogResult, not the
        ' WPF Boolean?.
        Dim Dlg As Forms.OpenFileDialog = New Forms.OpenFileDialog()
        Dlg.FileName = ""
        Dlg.Filter = "Png Files (*.png)|*.png"
        Dlg.Multiselect = False
        Dim response As Forms.DialogResult
        response = Dlg.ShowDialog()
        If response = Forms.DialogResult.OK Then 'user pressed OK button
            If Dlg.FileName <> "" Then
                Dim newPathFileName As String = CustomIconPath(imgName)
                ' The path is empty when GlobalProgram is below 1, and then nothing is copied or
                ' changed.
                If newPathFileName <> "" Then
                    ' Overwrite is True, so picking a second file replaces the earlier custom icon
                    ' of the same name.
                    File.Copy(Dlg.FileName, newPathFileName, True)
                    SetLogo(img, newPathFileName)
                    btn.IsEnabled = True
                End If
            End If
        End If
    End Sub

    Public Sub DeleteLogo(img As System.Windows.Controls.Image, imgName As String, old As String)
        Dim newPathFileName As String = CustomIconPath(imgName)
        If newPathFileName <> "" Then
            Try
                ' Any exception here, such as access denied, is shown to the user, and the
                ' built-in picture is still put back afterwards.
                File.Delete(newPathFileName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Dim bmi As BitmapSource
            ' The relative URI names a built-in image, for example "resources/bed.png", instead of
            ' a file in the custom folder.
            bmi = New BitmapImage(New Uri(old, UriKind.Relative))
            If bmi IsNot Nothing Then
                img.Source = bmi
            End If
        End If


    End Sub

    Private Sub btnBedsChange_Click(sender As Object, e As RoutedEventArgs) Handles btnBedsChange.Click
        SelectLogo(imgBeds, btnBedsDelete, "rsBeds.png")
    End Sub
    Private Sub btnBathChange_Click(sender As Object, e As RoutedEventArgs) Handles btnBathChange.Click
        SelectLogo(imgBaths, btnBathDelete, "rsBaths.png")
    End Sub

    Private Sub btnRecpChange_Click(sender As Object, e As RoutedEventArgs) Handles btnRecpChange.Click
        SelectLogo(imgRecp, btnRecpDelete, "rsRecps.png")
    End Sub
    Private Sub btnBedsDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnBedsDelete.Click
        DeleteLogo(imgBeds, "rsBeds.png", "resources/bed.png")
        ' The button is disabled once DeleteLogo returns, whatever happened inside it.
        btnBedsDelete.IsEnabled = False
    End Sub
    Private Sub btnBathDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnBathDelete.Click
        DeleteLogo(imgBaths, "rsBaths.png", "resources/bath.png")
        btnBathDelete.IsEnabled = False
    End Sub
    Private Sub btnRecpDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnRecpDelete.Click
        DeleteLogo(imgRecp, "rsRecps.png", "resources/chair.png")
        btnRecpDelete.IsEnabled = False
    End Sub

    Private Sub ChangeIcons_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.WindowState = WindowState.Normal
        ' The window is restored and brought to the front before the saved custom icons are
        ' applied.
        Me.Activate()
        SetCustomIcons()

    End Sub

    ''' <summary>
    ''' File names here must match those passed to SelectLogo and DeleteLogo, or custom icons will
    ''' not be found. A Delete button is enabled only when its custom file exists.
    ''' </summary>
    Public Sub SetCustomIcons()
        If SetCustomIcon(imgBeds, "rsBeds.png") Then btnBedsDelete.IsEnabled = True
        If SetCustomIcon(imgBaths, "rsBaths.png") Then btnBathDelete.IsEnabled = True
        If SetCustomIcon(imgRecp, "rsRecps.png") Then btnRecpDelete.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Where the custom icon imgName is kept. GlobalProgram above 1 keeps custom icons in
    ''' WorkingDirectory, exactly 1 in the shared custom folder; any other value gives an empty
    ''' path, and nothing is copied, deleted or shown.
    ''' </summary>
    Public Shared Function CustomIconPath(imgName As String) As String
        If My.Settings.GlobalProgram > 1 Then
            ' For example, with a WorkingDirectory of C:\Data, rsBeds.png resolves to
            ' C:\Data\rsBeds.png.
            Return Path.Combine(My.Settings.WorkingDirectory, imgName)
        ElseIf My.Settings.GlobalProgram = 1 Then
            ' The trailing backslash on data\images\custom\ makes the last Combine append imgName
            ' inside that folder.
            Return Path.Combine(Path.Combine(Path.Combine(RollConn._lanPath, RollConn._ProgDir), "data\images\custom\"), imgName)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Shows the custom icon imgName in img when its file exists, and says whether it did.
    ''' </summary>
    Public Shared Function SetCustomIcon(img As System.Windows.Controls.Image, imgName As String) As Boolean
        Dim fileName As String = CustomIconPath(imgName)
        ' The empty-path check comes first, so File.Exists is called only for a real path.
        If fileName <> "" AndAlso File.Exists(fileName) Then
            SetLogo(img, fileName)
            Return True
        End If
        Return False
    End Function

End Class
