' Supplies a toolstrip colour scheme: hovered buttons are shaded around white, pressed buttons
' around gold, checked buttons around yellow, and the overflow button around a colour given by the
' caller. Each gradient is derived from one base colour through ControlPaint's light and dark
' variants.
Imports System.Windows.Forms
Imports System.Drawing

Public Class ToolbarColourTable
    Inherits ProfessionalColorTable

    ''' <summary>
    ''' The first three colours are fixed; the overflow colour is always replaced by the
    ''' constructor's argument, so Red is never used.
    ''' </summary>
    Private _MouseoverColor As Color = Color.White
    Private _MousedownColor As Color = Color.Gold
    Private _CheckedColor As Color = Color.Yellow
    Private _OverflowButtonColor As Color = Color.Red

    Public Sub New(ByVal color As Color)
        Me._OverflowButtonColor = color
    End Sub

    Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As System.Drawing.Color
        Get
            ' Light's second argument blends from the light shade at 0 to the lightest at 1, so
            ' 0.5 is halfway between.
            Return ControlPaint.Light(_MouseoverColor, 0.5F)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As System.Drawing.Color
        Get
            Return _MouseoverColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As System.Drawing.Color
        Get
            ' A factor of 0 gives the plain dark shade, so each gradient ends darker than its
            ' middle.
            Return ControlPaint.Dark(_MouseoverColor, 0.0F)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientBegin() As System.Drawing.Color
        Get
            ' A factor of 1.0 gives the lightest shade of gold at the start of the pressed
            ' gradient.
            Return ControlPaint.Light(_MousedownColor, 1.0F)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As System.Drawing.Color
        Get
            Return _MousedownColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientEnd() As System.Drawing.Color
        Get
            Return ControlPaint.Dark(_MousedownColor, 0F)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedGradientBegin() As System.Drawing.Color
        Get
            Return ControlPaint.Light(_CheckedColor, 1.0F)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedGradientMiddle() As System.Drawing.Color
        Get
            Return _CheckedColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedGradientEnd() As System.Drawing.Color
        Get
            Return ControlPaint.Dark(_CheckedColor, 0.0F)
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientBegin() As System.Drawing.Color
        Get
            ' The overflow gradient starts and ends with the same half-light shade, so the base
            ' colour shows as a band in the middle.
            Return ControlPaint.Light(_OverflowButtonColor, 0.5F)
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientMiddle() As System.Drawing.Color
        Get
            Return _OverflowButtonColor
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientEnd() As System.Drawing.Color
        Get
            Return ControlPaint.Light(_OverflowButtonColor, 0.5F)
        End Get
    End Property
End Class
