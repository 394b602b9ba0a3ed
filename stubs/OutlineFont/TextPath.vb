' Stand-in for the OutlineFont library, which no package registry serves: TextPath, written from
' what Window1.xaml and Window1 set on it (Text, FontFamily, FontSize, Fill, Stroke,
' StrokeThickness). It draws the outline of its text as a Shape.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' Text drawn as a geometry: Fill paints the letters and Stroke outlines them.
''' </summary>
Public Class TextPath
    Inherits Shape

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(TextPath),
        New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender))
    Public Shared ReadOnly FontFamilyProperty As DependencyProperty = TextElement.FontFamilyProperty.AddOwner(GetType(TextPath),
        New FrameworkPropertyMetadata(SystemFonts.MessageFontFamily, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender))
    Public Shared ReadOnly FontSizeProperty As DependencyProperty = TextElement.FontSizeProperty.AddOwner(GetType(TextPath),
        New FrameworkPropertyMetadata(SystemFonts.MessageFontSize, FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property FontFamily As FontFamily
        Get
            Return CType(GetValue(FontFamilyProperty), FontFamily)
        End Get
        Set(value As FontFamily)
            SetValue(FontFamilyProperty, value)
        End Set
    End Property

    Public Property FontSize As Double
        Get
            Return CDbl(GetValue(FontSizeProperty))
        End Get
        Set(value As Double)
            SetValue(FontSizeProperty, value)
        End Set
    End Property

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Dim typeface As New Typeface(FontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)
            Dim formatted As New FormattedText(If(Text, String.Empty), CultureInfo.CurrentUICulture, FlowDirection.LeftToRight,
                                               typeface, FontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
            Return formatted.BuildGeometry(New Point(0, 0))
        End Get
    End Property
End Class
