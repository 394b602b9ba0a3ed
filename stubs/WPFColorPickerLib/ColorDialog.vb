' Stand-in for WPFColorPickerLib, which no package registry serves: ColorDialog, written from what
' ConfigWindow.setColour uses (SelectedColor, Owner, ShowDialog). The colour is typed as
' #AARRGGBB, #RRGGBB or a colour name; OK takes it and Cancel leaves SelectedColor as it was.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ColorDialog
    Inherits Window

    Private ReadOnly _colourText As New TextBox With {.Width = 160, .Margin = New Thickness(0, 0, 0, 8)}
    Private _selectedColor As Color

    Public Sub New()
        Title = "Colour (#AARRGGBB)"
        SizeToContent = SizeToContent.WidthAndHeight
        ResizeMode = ResizeMode.NoResize
        WindowStartupLocation = WindowStartupLocation.CenterOwner

        Dim btnOK As New Button With {.Content = "OK", .Width = 75, .IsDefault = True}
        Dim btnCancel As New Button With {.Content = "Cancel", .Width = 75, .IsCancel = True, .Margin = New Thickness(6, 0, 0, 0)}
        AddHandler btnOK.Click, AddressOf btnOK_Click
        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
        buttons.Children.Add(btnOK)
        buttons.Children.Add(btnCancel)
        Dim layout As New StackPanel With {.Margin = New Thickness(10)}
        layout.Children.Add(_colourText)
        layout.Children.Add(buttons)
        Content = layout
    End Sub

    Public Property SelectedColor As Color
        Get
            Return _selectedColor
        End Get
        Set(value As Color)
            _selectedColor = value
            _colourText.Text = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Text that is not a colour keeps the dialog open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs)
        Try
            SelectedColor = CType(ColorConverter.ConvertFromString(_colourText.Text), Color)
            DialogResult = True
        Catch ex As FormatException
            MessageBox.Show(Me, "Please type a colour such as #FF336699", Title, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
End Class
