''' <summary>
''' Describes one slideshow image by its path, its caption and its sliding effect. The effect is
''' None unless the three-argument constructor sets it, and the parameterless constructor leaves
''' path and caption empty. ToString returns the caption, so an item shown without a template
''' displays that text.
''' </summary>
Public Class ImageInfo
  Public Property Path As String
  Public Property Caption As String
  Public Property SlidingEffect As SlideShow.SlidingEffectEnum
  Public Sub New()
    Path = String.Empty
    Caption = String.Empty
    SlidingEffect = SlideShow.SlidingEffectEnum.None
  End Sub
  Public Sub New(path As String, caption As String)
    Me.Path = path
    Me.Caption = caption
    SlidingEffect = SlideShow.SlidingEffectEnum.None
  End Sub
  Public Sub New(path As String, caption As String, slidingEffect As SlideShow.SlidingEffectEnum)
    Me.Path = path
    Me.Caption = caption
    Me.SlidingEffect = slidingEffect
  End Sub
  Public Overrides Function ToString() As String
    Return Caption
  End Function
End Class
