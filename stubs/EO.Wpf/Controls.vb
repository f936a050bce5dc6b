' Stand-in for the EO.Wpf control library (outside code that no registry serves): each control is a
' subclass of the WPF control of the same role, with the members that the program's XAML and code use.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Input
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://schemas.eowebsoft.com/2009/xaml/presentation", "EO.Wpf")>
<Assembly: XmlnsDefinition("http://schemas.eowebsoft.com/2009/xaml/presentation", "EO.Wpf.Primitives")>

Namespace EO.Wpf
    Public Enum TabItemOverflowStrategy
        Scroll
        Shrink
        Wrap
        Clip
    End Enum

    Public Class NewItemRequestedEventArgs
        Inherits RoutedEventArgs

        Public Sub New(ByVal routedEvent As RoutedEvent)
            MyBase.New(routedEvent)
        End Sub

        ''' <summary>The item that the handler hands to the tab control as the new tab.</summary>
        Public Property DataItem As Object
    End Class

    Public Class ItemCloseEventArgs
        Inherits RoutedEventArgs

        Public Sub New(ByVal routedEvent As RoutedEvent, ByVal item As Object)
            MyBase.New(routedEvent)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As Object
        Public Property Cancel As Boolean
    End Class

    Public Delegate Sub NewItemRequestedEventHandler(ByVal sender As Object, ByVal e As NewItemRequestedEventArgs)
    Public Delegate Sub ItemCloseEventHandler(ByVal sender As Object, ByVal e As ItemCloseEventArgs)

    Public Class TabControl
        Inherits System.Windows.Controls.TabControl

        Public Shared ReadOnly NewItemRequestedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("NewItemRequested", RoutingStrategy.Bubble, GetType(NewItemRequestedEventHandler), GetType(TabControl))
        Public Shared ReadOnly PreviewItemCloseEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("PreviewItemClose", RoutingStrategy.Tunnel, GetType(ItemCloseEventHandler), GetType(TabControl))

        Public Custom Event NewItemRequested As NewItemRequestedEventHandler
            AddHandler(value As NewItemRequestedEventHandler)
                [AddHandler](NewItemRequestedEvent, value)
            End AddHandler
            RemoveHandler(value As NewItemRequestedEventHandler)
                [RemoveHandler](NewItemRequestedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As NewItemRequestedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Public Custom Event PreviewItemClose As ItemCloseEventHandler
            AddHandler(value As ItemCloseEventHandler)
                [AddHandler](PreviewItemCloseEvent, value)
            End AddHandler
            RemoveHandler(value As ItemCloseEventHandler)
                [RemoveHandler](PreviewItemCloseEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ItemCloseEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Private m_tabItemOverflowStrategy As TabItemOverflowStrategy

        ''' <summary>How the tab headers are laid out when they do not fit in one row (see Primitives.TabStripPanel).</summary>
        Public Property TabItemOverflowStrategy As TabItemOverflowStrategy
            Get
                Return m_tabItemOverflowStrategy
            End Get
            Set(value As TabItemOverflowStrategy)
                m_tabItemOverflowStrategy = value
                If HeaderElement IsNot Nothing Then HeaderElement.InvalidateMeasure()
            End Set
        End Property

        ''' <summary>Asks for a new tab (NewItemRequested); a template's "new tab" button uses it.</summary>
        Public Shared ReadOnly NewItemCommand As New RoutedCommand("NewItem", GetType(TabControl))
        ''' <summary>Asks to close the tab of the parameter's item (PreviewItemClose); a tab's close button uses it.</summary>
        Public Shared ReadOnly CloseItemCommand As New RoutedCommand("CloseItem", GetType(TabControl))

        Public Sub New()
            CommandBindings.Add(New CommandBinding(NewItemCommand, Sub(s, e) RequestNewItem()))
            CommandBindings.Add(New CommandBinding(CloseItemCommand, Sub(s, e) CloseItem(e.Parameter)))
        End Sub


        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New TabItem()
        End Function


        ''' <summary>The header strip of the tabs, once the template is applied.</summary>
        Public ReadOnly Property HeaderElement As FrameworkElement
            Get
                Return TryCast(GetTemplateChild("HeaderPanel"), FrameworkElement)
            End Get
        End Property

        ''' <summary>Asks the handlers for a new tab and selects the item they hand back.</summary>
        Public Function RequestNewItem() As Object
            Dim e As New NewItemRequestedEventArgs(NewItemRequestedEvent)
            [RaiseEvent](e)
            Return e.DataItem
        End Function

        ''' <summary>Closes a tab unless a PreviewItemClose handler cancels it.</summary>
        Public Function CloseItem(ByVal item As Object) As Boolean
            Dim e As New ItemCloseEventArgs(PreviewItemCloseEvent, item)
            [RaiseEvent](e)
            If e.Cancel Then Return False
            If ItemsSource Is Nothing Then Items.Remove(item)
            Return True

        End Function
    End Class

    Public Class TabItem
        Inherits System.Windows.Controls.TabItem
    End Class

    Public Class WindowChrome
        Inherits ContentControl

        Public Property GlassFrameThickness As Thickness
        Public Property EnableGlass As Boolean
    End Class

    Public Class BareButton
        Inherits System.Windows.Controls.Button
    End Class

    Public Class BitmapButton
        Inherits System.Windows.Controls.Button

        Public Property Source As ImageSource
    End Class

    Public Class Button
        Inherits System.Windows.Controls.Button
    End Class

    Public Class CheckBox
        Inherits System.Windows.Controls.CheckBox

        Public Shared ReadOnly CheckStateChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("CheckStateChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CheckBox))

        Public Custom Event CheckStateChanged As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](CheckStateChangedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](CheckStateChangedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Protected Overrides Sub OnChecked(e As RoutedEventArgs)
            MyBase.OnChecked(e)
            [RaiseEvent](New RoutedEventArgs(CheckStateChangedEvent, Me))
        End Sub

        Protected Overrides Sub OnUnchecked(e As RoutedEventArgs)
            MyBase.OnUnchecked(e)
            [RaiseEvent](New RoutedEventArgs(CheckStateChangedEvent, Me))
        End Sub
    End Class

    Public Class RadioButton
        Inherits System.Windows.Controls.RadioButton
    End Class

    Public Class Calendar
        Inherits System.Windows.Controls.Calendar

        Public Shadows Event SelectedDateChanged As RoutedEventHandler

        Protected Overrides Sub OnSelectedDatesChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectedDatesChanged(e)
            RaiseEvent SelectedDateChanged(Me, New RoutedEventArgs())
        End Sub
    End Class

    ''' <summary>A drop-down menu: it opens as a popup, like a context menu.</summary>
    Public Class Menu
        Inherits System.Windows.Controls.ContextMenu
    End Class


    Public Class MenuItem
        Inherits System.Windows.Controls.MenuItem
    End Class

    Public Class SplitView
        Inherits Grid

        Public Shared ReadOnly SplitterPositionChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("SplitterPositionChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SplitView))

        Public Custom Event SplitterPositionChanged As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](SplitterPositionChangedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](SplitterPositionChangedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Private m_position As Double
        Private ReadOnly m_view1 As New ContentControl
        Private ReadOnly m_view2 As New ContentControl
        Private ReadOnly m_splitter As New GridSplitter With {.HorizontalAlignment = HorizontalAlignment.Stretch}

        ''' <summary>Two views side by side with a splitter between them; the second shows only when set.</summary>
        Public Sub New()
            ColumnDefinitions.Add(New ColumnDefinition)
            ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(0)})
            ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(0)})
            SetColumn(m_splitter, 1)
            SetColumn(m_view2, 2)
            Children.Add(m_view1)
            Children.Add(m_splitter)
            Children.Add(m_view2)
            AddHandler m_splitter.DragCompleted, Sub(s, e) SplitterPosition = ColumnDefinitions(0).ActualWidth
        End Sub

        ''' <summary>The width of the first view; setting it raises SplitterPositionChanged.</summary>
        Public Property SplitterPosition As Double
            Get
                Return m_position
            End Get
            Set(value As Double)
                m_position = value
                If View2 IsNot Nothing Then ColumnDefinitions(0).Width = New GridLength(value)
                [RaiseEvent](New RoutedEventArgs(SplitterPositionChangedEvent, Me))
            End Set
        End Property

        Public Property SplitterWidth As Double = 5

        Public Property View1 As Object
            Get
                Return m_view1.Content
            End Get
            Set(value As Object)
                m_view1.Content = value
            End Set
        End Property

        Public Property View2 As Object
            Get
                Return m_view2.Content
            End Get
            Set(value As Object)
                m_view2.Content = value
                Dim shown As Boolean = value IsNot Nothing
                ColumnDefinitions(1).Width = New GridLength(If(shown, SplitterWidth, 0))
                ColumnDefinitions(2).Width = If(shown, New GridLength(1, GridUnitType.Star), New GridLength(0))
                If Not shown Then ColumnDefinitions(0).Width = New GridLength(1, GridUnitType.Star)
            End Set
        End Property

        Public Property View1Width As GridLength
            Get
                Return ColumnDefinitions(0).Width
            End Get
            Set(value As GridLength)
                ColumnDefinitions(0).Width = value
            End Set
        End Property

        Public Property View2Width As GridLength
            Get
                Return ColumnDefinitions(2).Width
            End Get
            Set(value As GridLength)
                If View2 IsNot Nothing Then ColumnDefinitions(2).Width = value
            End Set
        End Property
    End Class


    ''' <summary>A view of a dock container: it holds dock items and shows the selected one.</summary>
    Public Class DockView
        Inherits ContentControl

        Private m_selectedItem As DockItem

        Public ReadOnly Property Items As New System.Collections.ObjectModel.ObservableCollection(Of DockItem)

        Public Sub New()
            AddHandler Items.CollectionChanged, AddressOf Items_CollectionChanged
        End Sub

        Public ReadOnly Property HasItems As Boolean
            Get
                Return Items.Count > 0
            End Get
        End Property

        Public Property SelectedItemIndex As Integer
            Get
                Return Items.IndexOf(m_selectedItem)
            End Get
            Set(value As Integer)
                SelectedItem = If(value >= 0 AndAlso value < Items.Count, Items(value), Nothing)
            End Set
        End Property

        Public Property SelectedItem As DockItem
            Get
                Return m_selectedItem
            End Get
            Set(value As DockItem)
                m_selectedItem = If(Items.Contains(value), value, Nothing)
                Content = m_selectedItem
            End Set
        End Property

        ''' <summary>The selected item stays selected while others come and go; without one, the last item is.</summary>
        Private Sub Items_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            For Each item As DockItem In Items
                item.View = Me
            Next
            If m_selectedItem Is Nothing OrElse Not Items.Contains(m_selectedItem) Then SelectedItemIndex = Items.Count - 1
        End Sub
    End Class

    Public Class DockItem
        Inherits ContentControl

        Public Property ItemId As String
        Public Property Title As String

        ''' <summary>The view that holds the item, if it stands in one.</summary>
        Public Property View As DockView

        Friend Property Container As DockContainer

        ''' <summary>Takes the item out of its view and out of its container.</summary>
        Public Sub Close()
            If View IsNot Nothing Then View.Items.Remove(Me)
            If Container IsNot Nothing Then Container.Forget(Me)
        End Sub
    End Class

    Public Class DockItemNeededEventArgs
        Inherits EventArgs

        Public Sub New(ByVal itemId As String)
            Me.ItemId = itemId
        End Sub

        Public ReadOnly Property ItemId As String
        ''' <summary>The item that the handler makes for ItemId.</summary>
        Public Property Item As DockItem
        ''' <summary>The view to show the item in, docked below the main area; Nothing shows it as the main area.</summary>
        Public Property View As DockView
    End Class

    ''' <summary>
    ''' Holds dock items by id. An item asked for that it does not hold yet is made by the ItemNeeded
    ''' handler; an item with no view fills the main area, the views of the others are docked below it.
    ''' </summary>
    Public Class DockContainer
        Inherits ContentControl

        Private ReadOnly m_items As New Dictionary(Of String, DockItem)
        Private ReadOnly m_layout As New DockPanel With {.LastChildFill = True}
        Private m_main As DockItem

        Public Event ItemNeeded As EventHandler(Of DockItemNeededEventArgs)

        Public Sub New()
            Content = m_layout
        End Sub

        Public Function GetItemById(ByVal id As String) As DockItem
            Dim item As DockItem = Nothing
            m_items.TryGetValue(id, item)
            Return item
        End Function

        Public Function ActivateItem(ByVal id As String) As DockItem
            Dim item As DockItem = GetItemById(id)
            If item Is Nothing Then
                Dim e As New DockItemNeededEventArgs(id)
                RaiseEvent ItemNeeded(Me, e)
                item = e.Item
                If item Is Nothing Then Return Nothing
                item.ItemId = id
                item.Container = Me
                m_items(id) = item
                If e.View Is Nothing Then
                    If m_main IsNot Nothing Then m_layout.Children.Remove(m_main)
                    m_main = item
                    m_layout.Children.Add(item)
                Else
                    If e.View.Parent Is Nothing Then
                        DockPanel.SetDock(e.View, System.Windows.Controls.Dock.Bottom)
                        e.View.Height = 200
                        m_layout.Children.Insert(0, e.View)
                    End If
                    If Not e.View.Items.Contains(item) Then e.View.Items.Add(item)
                End If
            End If
            If item.View IsNot Nothing Then item.View.SelectedItem = item
            Return item
        End Function

        Friend Sub Forget(ByVal item As DockItem)
            If item.ItemId IsNot Nothing Then m_items.Remove(item.ItemId)
            If item Is m_main Then
                m_layout.Children.Remove(item)
                m_main = Nothing
            End If
        End Sub
    End Class

    Public NotInheritable Class ThemeManager
        Private Sub New()
        End Sub

        Private Shared s_theme As String
        Private Shared s_dictionary As ResourceDictionary

        ''' <summary>
        ''' The application's theme: one of WPF's own theme dictionaries (Aero.NormalColor, Classic,
        ''' Luna.Homestead, Luna.Metallic, Luna.NormalColor, Royale.NormalColor), merged into the
        ''' application's resources in place of the one before; a name WPF has not leaves the look as it is.
        ''' </summary>
        Public Shared Property AppTheme As String
            Get
                Return s_theme
            End Get
            Set(value As String)
                Dim dictionary As ResourceDictionary
                Try
                    dictionary = New ResourceDictionary With {.Source = New Uri("/PresentationFramework." & value.Split("."c)(0) & ";v4.0.0.0;31bf3856ad364e35;component/themes/" & value & ".xaml", UriKind.Relative)}
                Catch ex As IO.IOException
                    Return
                End Try
                Dim merged As System.Collections.ObjectModel.Collection(Of ResourceDictionary) = Application.Current.Resources.MergedDictionaries
                If s_dictionary IsNot Nothing Then merged.Remove(s_dictionary)
                merged.Add(dictionary)
                s_dictionary = dictionary
                s_theme = value
            End Set
        End Property
    End Class

    Public NotInheritable Class UIElementHelper
        Private Sub New()
        End Sub

        ''' <summary>Finds a named element below the given one, in its visual tree or its template.</summary>
        Public Shared Function GetVisualChild(ByVal parent As DependencyObject, ByVal name As String) As Object
            If parent Is Nothing Then Return Nothing
            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
                Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
                Dim element = TryCast(child, FrameworkElement)
                If element IsNot Nothing AndAlso element.Name = name Then Return child
                Dim found As Object = GetVisualChild(child, name)
                If found IsNot Nothing Then Return found
            Next
            Dim control = TryCast(parent, Control)
            If control IsNot Nothing AndAlso control.Template IsNot Nothing Then
                control.ApplyTemplate()
                Return control.Template.FindName(name, control)
            End If

            Return Nothing
        End Function
    End Class

    ''' <summary>The licence entry point: no key unlocks anything in the stand-in.</summary>
    Public NotInheritable Class Runtime
        Private Sub New()
        End Sub

        Public Shared Sub AddLicense(ByVal key As String)
        End Sub
    End Class
End Namespace

Namespace EO.Wpf.Primitives
    ''' <summary>
    ''' The tab headers' panel: it lays them out as its tab control's TabItemOverflowStrategy says: Wrap
    ''' in rows, Shrink in one row whose headers share the width, Clip in one row cut at the edge, Scroll
    ''' in one row moved just as far as keeps the selected header in view.
    ''' </summary>
    Public Class TabStripPanel
        Inherits Panel

        Public Sub New()
            ClipToBounds = True
        End Sub

        Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
            For Each child As UIElement In InternalChildren
                child.Measure(New Size(Double.PositiveInfinity, availableSize.Height))
            Next
            Return Layout(availableSize.Width, False)
        End Function

        Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
            Layout(finalSize.Width, True)
            Return finalSize
        End Function

        ''' <summary>The extent of the headers in the given width; with arrange, they are placed too.</summary>
        Private Function Layout(ByVal width As Double, ByVal arrange As Boolean) As Size
            Dim owner As TabControl = TryCast(ItemsControl.GetItemsOwner(Me), TabControl)
            Dim strategy As TabItemOverflowStrategy = If(owner Is Nothing, TabItemOverflowStrategy.Wrap, owner.TabItemOverflowStrategy)
            Dim children As List(Of UIElement) = InternalChildren.Cast(Of UIElement)().ToList()
            Dim total As Double = children.Sum(Function(c) c.DesiredSize.Width)
            Dim rowHeight As Double = If(children.Count = 0, 0, children.Max(Function(c) c.DesiredSize.Height))
            Dim scale As Double = If(strategy = TabItemOverflowStrategy.Shrink AndAlso total > width, width / total, 1)
            Dim x As Double = 0
            Dim y As Double = 0
            If strategy = TabItemOverflowStrategy.Scroll AndAlso total > width Then
                Dim selectedEnd As Double = 0
                For Each c As UIElement In children
                    selectedEnd += c.DesiredSize.Width
                    If TypeOf c Is System.Windows.Controls.TabItem AndAlso DirectCast(c, System.Windows.Controls.TabItem).IsSelected Then Exit For
                Next
                x = -Math.Max(0, selectedEnd - width)
            End If
            For Each c As UIElement In children
                Dim w As Double = c.DesiredSize.Width * scale
                If strategy = TabItemOverflowStrategy.Wrap AndAlso x > 0 AndAlso x + w > width Then
                    x = 0
                    y += rowHeight
                End If
                If arrange Then c.Arrange(New Rect(x, y, w, rowHeight))
                x += w
            Next
            Return New Size(If(Double.IsInfinity(width), total, Math.Min(total, width)), y + rowHeight)
        End Function
    End Class
End Namespace

Namespace EO.Wpf.Localization
    Public MustInherit Class Locale
        Public MustOverride ReadOnly Property Name As String
    End Class

    Public Class LocaleZhCN
        Inherits Locale
        Public Overrides ReadOnly Property Name As String = "zh-CN"
    End Class

    Public Class LocaleZhTW
        Inherits Locale
        Public Overrides ReadOnly Property Name As String = "zh-TW"
    End Class

    Public Class LocaleRu
        Inherits Locale
        Public Overrides ReadOnly Property Name As String = "ru"
    End Class

    Public Class LocaleEn
        Inherits Locale
        Public Overrides ReadOnly Property Name As String = "en"
    End Class

    Public Class LocaleJa
        Inherits Locale
        Public Overrides ReadOnly Property Name As String = "ja"
    End Class
End Namespace

Namespace EO.WebBrowser.Wpf
    ''' <summary>A WPF element that holds a WebView; once loaded, the view is created in a Windows Forms host inside it.</summary>
    Public Class WebControl
        Inherits ContentControl

        Public Property WebView As EO.WebBrowser.WebView = New EO.WebBrowser.WebView

        Public Sub New()
            AddHandler Loaded, AddressOf WebControl_Loaded
        End Sub

        Private Sub WebControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
            If WebView.IsCreated Then Return
            Dim panel As New System.Windows.Forms.Panel
            Content = New System.Windows.Forms.Integration.WindowsFormsHost With {.Child = panel}
            WebView.Create(panel.Handle)
        End Sub
    End Class

End Namespace
