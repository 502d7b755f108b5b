' Stand-in for MaterialDesignThemes.Wpf Card, PackIcon and HintAssist (MaterialDesign in XAML toolkit, not served):
' a plain bordered ContentControl, an icon control that shows its Kind as text, and the Hint attached property
' (shown as the tooltip of the control that carries it).

Namespace MaterialDesignThemes.Wpf

    Public Class Card
        Inherits ContentControl

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(Card), New FrameworkPropertyMetadata(GetType(Card)))
        End Sub
    End Class

    Public Enum PackIconKind
        Delete
        Pencil
    End Enum

    Public Class PackIcon
        Inherits Control

        Public Shared ReadOnly KindProperty As DependencyProperty =
            DependencyProperty.Register("Kind", GetType(PackIconKind), GetType(PackIcon))

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(PackIcon), New FrameworkPropertyMetadata(GetType(PackIcon)))
        End Sub

        Public Property Kind As PackIconKind
            Get
                Return CType(GetValue(KindProperty), PackIconKind)
            End Get
            Set(value As PackIconKind)
                SetValue(KindProperty, value)
            End Set
        End Property
    End Class

    Public NotInheritable Class HintAssist

        Private Sub New()
        End Sub

        Public Shared ReadOnly HintProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Hint", GetType(Object), GetType(HintAssist),
                New FrameworkPropertyMetadata(Nothing, AddressOf OnHintChanged))

        Public Shared Function GetHint(element As DependencyObject) As Object
            Return element.GetValue(HintProperty)
        End Function

        Public Shared Sub SetHint(element As DependencyObject, value As Object)
            element.SetValue(HintProperty, value)
        End Sub

        Private Shared Sub OnHintChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim fe = TryCast(d, FrameworkElement)
            If fe IsNot Nothing AndAlso fe.ToolTip Is Nothing Then fe.ToolTip = e.NewValue
        End Sub
    End Class

End Namespace
