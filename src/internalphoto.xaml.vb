' Image display control whose properties pass straight through to an image element and a caption
' text block, hiding the caption panel when the caption is empty.
Imports System.Windows

Public Class InternalPhoto
    Public Property imageSource As System.Windows.Media.ImageSource
        Get
            Return Me.imgInternal.Source
        End Get
        Set(value As System.Windows.Media.ImageSource)
            Me.imgInternal.Source = value
        End Set
    End Property
    Public Property imageCaption As String
        Get
            Return Me.txtCaption.Text
        End Get
        Set(value As String)
            ' Hidden rather than Collapsed, so the caption panel keeps its layout space.
            If value <> "" Then
                Me.stkCaption.Visibility = Visibility.Visible
            Else
                Me.stkCaption.Visibility = Visibility.Hidden
            End If
            Me.txtCaption.Text = value
        End Set
    End Property
End Class
