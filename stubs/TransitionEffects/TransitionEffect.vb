' Stand-in for the TransitionEffects library, which no package registry serves: TransitionEffect
' and the 30 effects that Window1.GetTransEffect creates by name. Their pixel shaders are a
' renderer and are not rebuilt here: every effect runs one pass-through shader, so the new
' picture shows as it is while Progress runs from 0 to 1 and the show waits for it to end.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects

''' <summary>
''' A transition from OldImage to the element it is set on, driven by animating Progress.
''' </summary>
Public MustInherit Class TransitionEffect
    Inherits ShaderEffect

    Public Shared ReadOnly InputProperty As DependencyProperty = ShaderEffect.RegisterPixelShaderSamplerProperty("Input", GetType(TransitionEffect), 0)
    Public Shared ReadOnly ProgressProperty As DependencyProperty = DependencyProperty.Register("Progress", GetType(Double), GetType(TransitionEffect), New UIPropertyMetadata(0.0))
    Public Shared ReadOnly OldImageProperty As DependencyProperty = DependencyProperty.Register("OldImage", GetType(Brush), GetType(TransitionEffect))

    ''' <summary>
    ''' ps_2_0 tokens for: dcl t0.xy; dcl_2d s0; texld r0, t0, s0; mov oC0, r0.
    ''' </summary>
    Private Shared ReadOnly PassThroughTokens As Integer() = {
        &HFFFF0200, &H200001F, &H80000000, &HB0030000, &H200001F, &H90000000, &HA00F0800,
        &H3000042, &H800F0000, &HB0E40000, &HA0E40800, &H2000001, &H800F0800, &H80E40000, &HFFFF}

    Protected Sub New()
        Dim bytes(PassThroughTokens.Length * 4 - 1) As Byte
        Buffer.BlockCopy(PassThroughTokens, 0, bytes, 0, bytes.Length)
        Dim shader As New PixelShader()
        shader.SetStreamSource(New MemoryStream(bytes))
        PixelShader = shader
        UpdateShaderValue(InputProperty)
    End Sub

    Public Property Progress As Double
        Get
            Return CDbl(GetValue(ProgressProperty))
        End Get
        Set(value As Double)
            SetValue(ProgressProperty, value)
        End Set
    End Property

    Public Property OldImage As Brush
        Get
            Return CType(GetValue(OldImageProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(OldImageProperty, value)
        End Set
    End Property
End Class

Public Class BandedSwirlTransitionEffect : Inherits TransitionEffect : End Class
Public Class BlindsTransitionEffect : Inherits TransitionEffect : End Class
Public Class BloodTransitionEffect : Inherits TransitionEffect : End Class
Public Class CircleRevealTransitionEffect : Inherits TransitionEffect : End Class
Public Class CircleStretchTransitionEffect : Inherits TransitionEffect : End Class
Public Class CircularBlurTransitionEffect : Inherits TransitionEffect : End Class
Public Class CloudRevealTransitionEffect : Inherits TransitionEffect : End Class
Public Class CrumbleTransitionEffect : Inherits TransitionEffect : End Class
Public Class DisolveTransitionEffect : Inherits TransitionEffect : End Class
Public Class DropFadeTransitionEffect : Inherits TransitionEffect : End Class
Public Class FadeTransitionEffect : Inherits TransitionEffect : End Class
Public Class LeastBrightTransitionEffect : Inherits TransitionEffect : End Class
Public Class LineRevealTransitionEffect : Inherits TransitionEffect : End Class
Public Class MostBrightTransitionEffect : Inherits TransitionEffect : End Class
Public Class PixelateInTransitionEffect : Inherits TransitionEffect : End Class
Public Class PixelateOutTransitionEffect : Inherits TransitionEffect : End Class
Public Class PixelateTransitionEffect : Inherits TransitionEffect : End Class
Public Class RadialBlurTransitionEffect : Inherits TransitionEffect : End Class
Public Class RadialWiggleTransitionEffect : Inherits TransitionEffect : End Class
Public Class RandomCircleRevealTransitionEffect : Inherits TransitionEffect : End Class
Public Class RippleTransitionEffect : Inherits TransitionEffect : End Class
Public Class RotateCrumbleTransitionEffect : Inherits TransitionEffect : End Class
Public Class SaturateTransitionEffect : Inherits TransitionEffect : End Class
Public Class ShrinkTransitionEffect : Inherits TransitionEffect : End Class
Public Class SlideInTransitionEffect : Inherits TransitionEffect : End Class
Public Class SmoothSwirlGridTransitionEffect : Inherits TransitionEffect : End Class
Public Class SwirlGridTransitionEffect : Inherits TransitionEffect : End Class
Public Class SwirlTransitionEffect : Inherits TransitionEffect : End Class
Public Class WaterTransitionEffect : Inherits TransitionEffect : End Class
Public Class WaveTransitionEffect : Inherits TransitionEffect : End Class
