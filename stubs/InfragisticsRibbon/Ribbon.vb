' Stand-in for the Infragistics ribbon library (Infragistics.Windows.Ribbon): only the members that
' the editor uses, each handed on to WPF's own ribbon (System.Windows.Controls.Ribbon)
Imports System.Windows.Controls
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://infragistics.com/Ribbon", "Infragistics.Windows.Ribbon")>

Public Class XamRibbonWindow
    Inherits RibbonWindow
End Class

''' <summary>
''' The window's content: the ribbon at the top and its own children below it
''' </summary>
Public Class RibbonWindowContentHost
    Inherits DockPanel

    Private _Ribbon As XamRibbon

    Property Ribbon As XamRibbon
        Get
            Return _Ribbon
        End Get
        Set(value As XamRibbon)
            _Ribbon = value
            DockPanel.SetDock(value, Dock.Top)
            Children.Insert(0, value)
        End Set
    End Property
End Class

Public Class XamRibbon
    Inherits System.Windows.Controls.Ribbon.Ribbon

    Shadows Property ApplicationMenu As ApplicationMenu
        Get
            Return CType(MyBase.ApplicationMenu, ApplicationMenu)
        End Get
        Set(value As ApplicationMenu)
            MyBase.ApplicationMenu = value
        End Set
    End Property

    ReadOnly Property Tabs As ItemCollection
        Get
            Return Items
        End Get
    End Property
End Class

Public Class ApplicationMenu
    Inherits RibbonApplicationMenu

    'The recent items are shown in the menu's auxiliary pane
    Private ReadOnly _RecentItemsList As New ItemsControl

    Public Sub New()
        AuxiliaryPaneContent = _RecentItemsList
    End Sub

    ReadOnly Property RecentItems As ItemCollection
        Get
            Return _RecentItemsList.Items
        End Get
    End Property

    Property FooterToolbar As ApplicationMenuFooterToolbar
        Get
            Return CType(FooterPaneContent, ApplicationMenuFooterToolbar)
        End Get
        Set(value As ApplicationMenuFooterToolbar)
            FooterPaneContent = value
        End Set
    End Property
End Class

Public Class ApplicationMenuFooterToolbar
    Inherits StackPanel
End Class

Public Class RibbonTabItem
    Inherits RibbonTab
End Class

Public Class RibbonGroup
    Inherits System.Windows.Controls.Ribbon.RibbonGroup

    Property Caption As String
        Get
            Return CStr(Header)
        End Get
        Set(value As String)
            Header = value
        End Set
    End Property
End Class

Public Class ButtonTool
    Inherits RibbonButton

    Property Caption As String
        Get
            Return Label
        End Get
        Set(value As String)
            Label = value
        End Set
    End Property
End Class
