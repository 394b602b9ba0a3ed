Imports System.Windows.Media

''' <summary>
''' Use this control to show the success of a sql call.
''' It smoothly fades itself out.
''' </summary>
Partial Public Class StatusFlash
    ''' <summary>
    ''' The text is drawn above the flash shape, which has the lower ZIndex.
    ''' </summary>
    Property statusText As String
        Set(value As String)
            txtStatus.Text = value
        End Set
        Get
            Return txtStatus.Text
        End Get
    End Property
    ''' <summary>
    ''' Replaces the shape's fill set in XAML. There is no getter.
    ''' </summary>
    WriteOnly Property flashBackColor As SolidColorBrush
        Set(value As SolidColorBrush)
            flashPath.Fill = value
        End Set
         
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
