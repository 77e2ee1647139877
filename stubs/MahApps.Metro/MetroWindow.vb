' Stand-in for the MahApps.Metro library, which can't be had here: MetroWindow is a plain WPF
' Window whose template (Themes/Generic.xaml) shows the WindowCommands in a strip named
' PART_TitleBar above the content, visible while ShowTitleBar is True.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>
<Assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")>

Namespace MahApps.Metro.Controls

    Public Class MetroWindow
        Inherits Window

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(MetroWindow), New FrameworkPropertyMetadata(GetType(MetroWindow)))
        End Sub

        Public Shared ReadOnly ShowTitleBarProperty As DependencyProperty =
            DependencyProperty.Register("ShowTitleBar", GetType(Boolean), GetType(MetroWindow), New PropertyMetadata(True))

        Public Property ShowTitleBar As Boolean
            Get
                Return CBool(GetValue(ShowTitleBarProperty))
            End Get
            Set(value As Boolean)
                SetValue(ShowTitleBarProperty, value)
            End Set
        End Property

        Public Shared ReadOnly WindowCommandsProperty As DependencyProperty =
            DependencyProperty.Register("WindowCommands", GetType(WindowCommands), GetType(MetroWindow))

        Public Property WindowCommands As WindowCommands
            Get
                Return CType(GetValue(WindowCommandsProperty), WindowCommands)
            End Get
            Set(value As WindowCommands)
                SetValue(WindowCommandsProperty, value)
            End Set
        End Property

    End Class

    ''' <summary>The buttons shown in the window's title strip, laid out side by side.</summary>
    Public Class WindowCommands
        Inherits System.Windows.Controls.ItemsControl

        Shared Sub New()
            Dim panel As New FrameworkElementFactory(GetType(System.Windows.Controls.StackPanel))
            panel.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal)
            Dim template As New System.Windows.Controls.ItemsPanelTemplate(panel)
            template.Seal()
            ItemsPanelProperty.OverrideMetadata(GetType(WindowCommands), New FrameworkPropertyMetadata(template))
        End Sub

    End Class

End Namespace
