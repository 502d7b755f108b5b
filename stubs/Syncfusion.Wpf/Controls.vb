' Stand-in for Syncfusion's WPF ChromelessWindow, SfTextInputLayout and SfBusyIndicator (paid, not served):
' a plain Window, a ContentControl that shows its Hint as tooltip, and a HeaderedContentControl that shows its Header.

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.Windows.Shared")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.Grid")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.UI.Xaml.TextInputLayout")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.syncfusion.com/wpf", "Syncfusion.Windows.Controls.Notification")>
<Assembly: System.Windows.Markup.XmlnsPrefix("http://schemas.syncfusion.com/wpf", "syncfusion")>

Namespace Syncfusion.Windows.Shared
    Public Class ChromelessWindow
        Inherits Window
    End Class
End Namespace

Namespace Syncfusion.UI.Xaml.TextInputLayout
    Public Class SfTextInputLayout
        Inherits ContentControl

        Public Property Hint As String
            Get
                Return TryCast(ToolTip, String)
            End Get
            Set(value As String)
                ToolTip = value
            End Set
        End Property
    End Class
End Namespace

Namespace Syncfusion.Windows.Controls.Notification
    Public Enum AnimationTypes
        Zoom
    End Enum

    Public Class SfBusyIndicator
        Inherits HeaderedContentControl

        Public Property AnimationType As AnimationTypes
    End Class
End Namespace
