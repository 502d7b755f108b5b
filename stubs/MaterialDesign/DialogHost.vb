' Stand-in for MaterialDesignThemes.Wpf.DialogHost (MaterialDesign in XAML toolkit, not served):
' a ContentControl that shows its DialogContent over its content while IsOpen is True.
' CloseDialogCommand (with a CommandParameter) raises DialogClosing with that parameter and closes the dialog.

<Assembly: System.Windows.Markup.XmlnsDefinition("http://materialdesigninxaml.net/winfx/xaml/themes", "MaterialDesignThemes.Wpf")>
<Assembly: System.Windows.Markup.XmlnsPrefix("http://materialdesigninxaml.net/winfx/xaml/themes", "materialDesign")>
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>

Namespace MaterialDesignThemes.Wpf

    Public Delegate Sub DialogOpenedEventHandler(sender As Object, eventArgs As DialogOpenedEventArgs)
    Public Delegate Sub DialogClosingEventHandler(sender As Object, eventArgs As DialogClosingEventArgs)

    ''' <summary>
    ''' Carries no data, unlike MaterialDesign's DialogOpenedEventArgs, which gives the opened
    ''' dialog's session.
    ''' </summary>
    Public Class DialogOpenedEventArgs
        Inherits EventArgs
    End Class

    Public Class DialogClosingEventArgs
        Inherits EventArgs

        Public Sub New(parameter As Object)
            Me.Parameter = parameter
        End Sub

        Public ReadOnly Property Parameter As Object
        Public ReadOnly Property IsCancelled As Boolean

        Public Sub Cancel()
            _IsCancelled = True
        End Sub
    End Class

    Public Class DialogHost
        Inherits ContentControl

        Public Shared ReadOnly CloseDialogCommand As New RoutedCommand("CloseDialog", GetType(DialogHost))

        Public Shared ReadOnly IsOpenProperty As DependencyProperty =
            DependencyProperty.Register("IsOpen", GetType(Boolean), GetType(DialogHost),
                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnIsOpenChanged))

        Public Shared ReadOnly DialogContentProperty As DependencyProperty =
            DependencyProperty.Register("DialogContent", GetType(Object), GetType(DialogHost))

        Public Shared ReadOnly CloseOnClickAwayProperty As DependencyProperty =
            DependencyProperty.Register("CloseOnClickAway", GetType(Boolean), GetType(DialogHost), New PropertyMetadata(False))

        Public Event DialogOpened As DialogOpenedEventHandler
        Public Event DialogClosing As DialogClosingEventHandler

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(DialogHost), New FrameworkPropertyMetadata(GetType(DialogHost)))
        End Sub

        Public Sub New()
            CommandBindings.Add(New CommandBinding(CloseDialogCommand, AddressOf OnCloseDialog))
        End Sub

        Public Property IsOpen As Boolean
            Get
                Return CBool(GetValue(IsOpenProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsOpenProperty, value)
            End Set
        End Property

        Public Property DialogContent As Object
            Get
                Return GetValue(DialogContentProperty)
            End Get
            Set(value As Object)
                SetValue(DialogContentProperty, value)
            End Set
        End Property

        Public Property CloseOnClickAway As Boolean
            Get
                Return CBool(GetValue(CloseOnClickAwayProperty))
            End Get
            Set(value As Boolean)
                SetValue(CloseOnClickAwayProperty, value)
            End Set
        End Property

        Private Shared Sub OnIsOpenChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim host = DirectCast(d, DialogHost)
            If CBool(e.NewValue) Then host.RaiseDialogOpened()
        End Sub

        Private Sub RaiseDialogOpened()
            RaiseEvent DialogOpened(Me, New DialogOpenedEventArgs())
        End Sub

        Private Sub OnCloseDialog(sender As Object, e As ExecutedRoutedEventArgs)
            Dim args As New DialogClosingEventArgs(e.Parameter)
            RaiseEvent DialogClosing(Me, args)
            If Not args.IsCancelled Then IsOpen = False
            e.Handled = True
        End Sub

        Protected Overrides Sub OnPreviewMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            If IsOpen AndAlso CloseOnClickAway AndAlso e.OriginalSource Is GetTemplateChild("PART_Overlay") Then
                ' The closing parameter is always Nothing here, whereas MaterialDesign's
                ' DialogHost passes its CloseOnClickAwayParameter, a property this stub lacks.
                Dim args As New DialogClosingEventArgs(Nothing)
                RaiseEvent DialogClosing(Me, args)
                If Not args.IsCancelled Then IsOpen = False
            End If
        End Sub
    End Class

End Namespace
