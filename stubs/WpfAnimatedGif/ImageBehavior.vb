' Stand-in for WpfAnimatedGif (outside code): the ImageBehavior attached properties that the XAML sets.
' The image is shown still; AnimationLoaded is raised once the image is loaded.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Animation

<Assembly: XmlnsDefinition("http://wpfanimatedgif.codeplex.com", "WpfAnimatedGif")>

Namespace WpfAnimatedGif
    Public NotInheritable Class ImageBehavior
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The stub stores the repeat behavior but never reads it, because the image is shown
        ''' still. The real library uses it to decide how often the animation loops.
        ''' </summary>
        Public Shared ReadOnly RepeatBehaviorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("RepeatBehavior", GetType(RepeatBehavior), GetType(ImageBehavior), New PropertyMetadata(Nothing))

        Public Shared Function GetRepeatBehavior(ByVal obj As DependencyObject) As RepeatBehavior
            Return CType(obj.GetValue(RepeatBehaviorProperty), RepeatBehavior)
        End Function

        Public Shared Sub SetRepeatBehavior(ByVal obj As DependencyObject, ByVal value As RepeatBehavior)
            obj.SetValue(RepeatBehaviorProperty, value)
        End Sub

        Public Shared ReadOnly AnimationLoadedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("AnimationLoaded", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(ImageBehavior))

        Public Shared Sub AddAnimationLoadedHandler(ByVal d As DependencyObject, ByVal handler As RoutedEventHandler)
            Dim element = TryCast(d, UIElement)
            If element Is Nothing Then Return
            element.AddHandler(AnimationLoadedEvent, handler)
            Dim image = TryCast(d, Image)
            If image IsNot Nothing Then
                AddHandler image.Loaded, Sub(s, e) image.RaiseEvent(New RoutedEventArgs(AnimationLoadedEvent, image))
            End If
        End Sub

        Public Shared Sub RemoveAnimationLoadedHandler(ByVal d As DependencyObject, ByVal handler As RoutedEventHandler)
            Dim element = TryCast(d, UIElement)
            If element IsNot Nothing Then element.RemoveHandler(AnimationLoadedEvent, handler)
        End Sub
    End Class
End Namespace
