' Stands in for DevExpress.XtraBars (DevExpress.XtraBars assembly): the bar manager, its bars and bar items,
' sub menus and popup menus, over ToolStrip, StatusStrip and ContextMenuStrip. An item can be shown in several
' places through links (a bar's LinksPersistInfo, BarSubItem.AddItem, PopupMenu.AddItem); each link is shown
' by a ToolStripItem that follows the item's Caption, Glyph, Enabled, Visibility and Appearance.ForeColor.
' A click on a link raises the item's ItemClick and then its manager's ItemClick, both with the manager as
' sender (whose PressedLink is the clicked link).
Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarDockStyle
        None
        Left
        Top
        Right
        Bottom
        Standalone
    End Enum

    Public Enum BarItemLinkAlignment
        [Default]
        Left
        Right
        Near
        Far
    End Enum

    Public Enum BarItemVisibility
        Always
        Never
        OnlyInCustomizing
        OnlyInRuntime
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ''' <summary>Something that holds links: a Bar, a BarSubItem or a PopupMenu.</summary>
    Friend Interface ILinkOwner
        Sub LinksChanged()
        Function OwnerManager() As BarManager
    End Interface

    ''' <summary>One place where an item is shown. OwnerItem is the BarSubItem that holds it, if any.</summary>
    Public Class BarItemLink
        Friend Owner As ILinkOwner
        Friend ReadOnly Tools As New List(Of ToolStripItem)

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
        ''' <summary>
        ''' BeginGroup is read only when the tools are built. Changing it on a link that is already
        ''' shown adds or drops no separator until its owner's links change. DevExpress shows the
        ''' change at once.
        ''' </summary>
        Public Property BeginGroup As Boolean

        Public ReadOnly Property OwnerItem As BarItem
            Get
                Return TryCast(Owner, BarItem)
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return Item.Caption
            End Get
        End Property

        Public ReadOnly Property Manager As BarManager
            Get
                If Item.Manager IsNot Nothing Then Return Item.Manager
                Return If(Owner Is Nothing, Nothing, Owner.OwnerManager())
            End Get
        End Property

        Friend Function CreateTool(inDropDown As Boolean) As ToolStripItem
            Dim t = Item.CreateTool(inDropDown)
            t.Tag = Me
            Tools.Add(t)
            Item.SyncTool(t)
            AddHandler t.Click, Sub() Item.PerformLinkClick(Me)
            Dim sb = TryCast(Item, BarSubItem)
            If sb IsNot Nothing Then FillTools(DirectCast(t, ToolStripDropDownItem).DropDownItems, sb.ItemLinks, True)
            Return t
        End Function

        ''' <summary>Replaces the tools in items by new ones for links.</summary>
        Friend Shared Sub FillTools(items As ToolStripItemCollection, links As IList(Of BarItemLink), inDropDown As Boolean)
            ReleaseTools(items)
            For i As Integer = 0 To links.Count - 1
                If links(i).BeginGroup AndAlso i > 0 Then items.Add(New ToolStripSeparator)
                items.Add(links(i).CreateTool(inDropDown))
            Next
        End Sub

        Friend Shared Sub ReleaseTools(items As ToolStripItemCollection)
            For Each t As ToolStripItem In items.Cast(Of ToolStripItem).ToList()
                Dim l = TryCast(t.Tag, BarItemLink)
                If l IsNot Nothing Then l.Tools.Remove(t)
                Dim dd = TryCast(t, ToolStripDropDownItem)
                If dd IsNot Nothing Then ReleaseTools(dd.DropDownItems)
            Next
            items.Clear()
        End Sub
    End Class

    Public Class BarItemLinkCollection
        Inherits Collection(Of BarItemLink)

        Private ReadOnly owner As ILinkOwner

        Friend Sub New(owner As ILinkOwner)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, link As BarItemLink)
            link.Owner = owner
            link.Item.LinkList.Add(link)
            MyBase.InsertItem(index, link)
            owner.LinksChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Item.LinkList.Remove(Me(index))
            MyBase.RemoveItem(index)
            owner.LinksChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each l In Me
                l.Item.LinkList.Remove(l)
            Next
            MyBase.ClearItems()
            owner.LinksChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, link As BarItemLink)
            RemoveAt(index)
            Insert(index, link)
        End Sub
    End Class

    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean
    End Class

    ''' <summary>The designer's list of links; each entry added becomes a link of the owner.</summary>
    Public Class LinksInfo
        Inherits RangeCollection(Of LinkPersistInfo)

        Private ReadOnly links As BarItemLinkCollection

        Friend Sub New(links As BarItemLinkCollection)
            Me.links = links
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, info As LinkPersistInfo)
            MyBase.InsertItem(index, info)
            links.Add(New BarItemLink(info.Item) With {.BeginGroup = info.BeginGroup})
        End Sub
    End Class

    Public MustInherit Class BarItem
        Inherits Component

        Friend ReadOnly LinkList As New List(Of BarItemLink)
        Private _caption As String = ""
        Private _glyph As Image
        Private _enabled As Boolean = True
        Private _visibility As BarItemVisibility = BarItemVisibility.Always
        Private _alignment As BarItemLinkAlignment

        Public Property Name As String = ""
        Public Property Id As Integer
        Public Property Tag As Object
        Public Property Manager As BarManager
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Event ItemClick As ItemClickEventHandler

        Protected Sub New()
            AddHandler Appearance.Changed, Sub() Sync()
        End Sub

        Public ReadOnly Property Links As IList(Of BarItemLink)
            Get
                Return LinkList.AsReadOnly()
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                Sync()
            End Set
        End Property

        Public Property Glyph As Image
            Get
                Return _glyph
            End Get
            Set(value As Image)
                _glyph = value
                Sync()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                Sync()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value
                Sync()
            End Set
        End Property

        Public Property Alignment As BarItemLinkAlignment
            Get
                Return _alignment
            End Get
            Set(value As BarItemLinkAlignment)
                _alignment = value
                Sync()
            End Set
        End Property

        ''' <summary>The manager that hears this item's clicks: its own, or that of the first place it is shown in.</summary>
        Friend Function FindManager() As BarManager
            If Manager IsNot Nothing Then Return Manager
            For Each l In LinkList
                Dim m = l.Manager
                If m IsNot Nothing Then Return m
            Next
            Return Nothing
        End Function

        Friend Sub PerformLinkClick(link As BarItemLink)
            If Not _enabled Then Return
            OnClickCore(link)
            Dim m = If(link IsNot Nothing, link.Manager, FindManager())
            If m IsNot Nothing Then m.PressedLink = link
            Dim e As New ItemClickEventArgs(Me, link)
            RaiseEvent ItemClick(If(m, CObj(Me)), e)
            If m IsNot Nothing Then m.RaiseItemClick(e)
        End Sub

        Friend Overridable Sub OnClickCore(link As BarItemLink)
        End Sub

        Friend Overridable Function CreateTool(inDropDown As Boolean) As ToolStripItem
            If inDropDown Then Return New ToolStripMenuItem
            Return New ToolStripButton
        End Function

        Friend Overridable Sub SyncTool(t As ToolStripItem)
            t.Text = _caption
            t.Image = _glyph
            t.Enabled = _enabled
            ' Any visibility except Never shows the tool, so an OnlyInCustomizing item also
            ' appears at run time. DevExpress hides such an item outside customization.
            t.Visible = _visibility <> BarItemVisibility.Never
            ' Only Appearance.ForeColor reaches the tool. Appearance.BackColor, Font and
            ' TextOptions change nothing here. DevExpress draws the item with them when the
            ' matching Options flags are set.
            t.ForeColor = Appearance.ForeColor
            t.Alignment = If(_alignment = BarItemLinkAlignment.Right OrElse _alignment = BarItemLinkAlignment.Far,
                             ToolStripItemAlignment.Right, ToolStripItemAlignment.Left)
        End Sub

        ''' <summary>Shows the item's state in every tool of every link.</summary>
        Protected Sub Sync()
            For Each l In LinkList.ToList()
                For Each t In l.Tools.ToList()
                    SyncTool(t)
                Next
            Next
        End Sub

        Private Shared ReadOnly checkGlyphs As New Dictionary(Of Boolean, Image)

        ''' <summary>A check item on a bar is a button whose image is a check box.</summary>
        Friend Shared Function NewCheckTool() As ToolStripItem
            Return New ToolStripButton With {.ImageScaling = ToolStripItemImageScaling.None}
        End Function

        Friend Shared Sub ShowChecked(t As ToolStripItem, value As Boolean)
            Dim mi = TryCast(t, ToolStripMenuItem)
            If mi IsNot Nothing Then
                mi.Checked = value
                Return
            End If
            If Not checkGlyphs.ContainsKey(value) Then
                Dim bmp As New Bitmap(13, 13)
                Using g = Graphics.FromImage(bmp)
                    ControlPaint.DrawCheckBox(g, 0, 0, 13, 13, If(value, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                End Using
                checkGlyphs(value) = bmp
            End If
            t.Image = checkGlyphs(value)
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>A drop-down: its links show in a sub menu.</summary>
    Public Class BarSubItem
        Inherits BarItem
        Implements ILinkOwner

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public ReadOnly Property LinksPersistInfo As LinksInfo

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            LinksPersistInfo = New LinksInfo(ItemLinks)
        End Sub

        Public Function AddItem(item As BarItem) As BarItemLink
            Dim l As New BarItemLink(item)
            ItemLinks.Add(l)
            Return l
        End Function

        Friend Overrides Function CreateTool(inDropDown As Boolean) As ToolStripItem
            Return New ToolStripMenuItem
        End Function

        Private Sub LinksChanged() Implements ILinkOwner.LinksChanged
            For Each l In LinkList.ToList()
                For Each t In l.Tools.ToList()
                    BarItemLink.FillTools(DirectCast(t, ToolStripDropDownItem).DropDownItems, ItemLinks, True)
                Next
            Next
        End Sub

        Private Function OwnerManager() As BarManager Implements ILinkOwner.OwnerManager
            Return FindManager()
        End Function
    End Class

    Public Class BarCheckItem
        Inherits BarItem

        Private _checked As Boolean
        Public Event CheckedChanged As ItemClickEventHandler

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                SetChecked(value, Nothing)
            End Set
        End Property

        Private Sub SetChecked(value As Boolean, link As BarItemLink)
            If value = _checked Then Return
            _checked = value
            Sync()
            RaiseEvent CheckedChanged(Me, New ItemClickEventArgs(Me, link))
        End Sub

        Friend Overrides Sub OnClickCore(link As BarItemLink)
            SetChecked(Not _checked, link)
        End Sub

        Friend Overrides Function CreateTool(inDropDown As Boolean) As ToolStripItem
            Return If(inDropDown, New ToolStripMenuItem, NewCheckTool())
        End Function

        Friend Overrides Sub SyncTool(t As ToolStripItem)
            MyBase.SyncTool(t)
            ' ShowChecked runs after the base SyncTool has copied Glyph, so on a bar the check-box
            ' image replaces the item's Glyph. DevExpress keeps the glyph and, by default, shows a
            ' checked item as a pressed button.
            ShowChecked(t, _checked)
        End Sub
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        Private _textAlignment As StringAlignment = StringAlignment.Near

        Public Property TextAlignment As StringAlignment
            Get
                Return _textAlignment
            End Get
            Set(value As StringAlignment)
                _textAlignment = value
                Sync()
            End Set
        End Property

        Friend Overrides Function CreateTool(inDropDown As Boolean) As ToolStripItem
            Return New ToolStripLabel
        End Function

        Friend Overrides Sub SyncTool(t As ToolStripItem)
            MyBase.SyncTool(t)
            t.TextAlign = If(_textAlignment = StringAlignment.Center, ContentAlignment.MiddleCenter,
                          If(_textAlignment = StringAlignment.Far, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft))
        End Sub
    End Class

    ''' <summary>An editor on a bar: a check box for a RepositoryItemCheckEdit, a marquee bar for a
    ''' RepositoryItemMarqueeProgressBar, else its caption and value as text.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object
        Public Property Edit As RepositoryItem

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                Sync()
            End Set
        End Property

        Private ReadOnly Property IsCheck As Boolean
            Get
                Return TypeOf Edit Is RepositoryItemCheckEdit
            End Get
        End Property

        Friend Overrides Sub OnClickCore(link As BarItemLink)
            If IsCheck Then EditValue = Not (TypeOf _editValue Is Boolean AndAlso CBool(_editValue))
        End Sub

        Friend Overrides Function CreateTool(inDropDown As Boolean) As ToolStripItem
            If IsCheck Then Return If(inDropDown, New ToolStripMenuItem, NewCheckTool())
            If TypeOf Edit Is RepositoryItemMarqueeProgressBar Then Return New ToolStripProgressBar With {.Style = ProgressBarStyle.Marquee}
            Return New ToolStripLabel
        End Function

        Friend Overrides Sub SyncTool(t As ToolStripItem)
            MyBase.SyncTool(t)
            If IsCheck Then
                ShowChecked(t, TypeOf _editValue Is Boolean AndAlso CBool(_editValue))
            ElseIf TypeOf t Is ToolStripLabel AndAlso _editValue IsNot Nothing Then
                t.Text = (Caption & " " & _editValue.ToString()).Trim()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Of these options only MultiLine is read, by Bar.GetStrip. The others are stored but change
    ''' nothing, which is unlike DevExpress. For instance, a bottom bar becomes a StatusStrip, which
    ''' shows a sizing grip whatever DrawSizeGrip holds.
    ''' </summary>
    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DrawDragBorder As Boolean = True
        Public Property MultiLine As Boolean
        Public Property RotateWhenVertical As Boolean = True
        Public Property UseWholeRow As Boolean
        Public Property DrawSizeGrip As Boolean
    End Class

    ''' <summary>A tool bar. Its manager shows it as a ToolStrip (a StatusStrip at the bottom), whose items
    ''' wrap onto more rows when OptionsBar.MultiLine is set.</summary>
    Public Class Bar
        Implements ILinkOwner

        Friend Strip As ToolStrip
        Public Property BarName As String = ""
        Public Property Text As String = ""
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top
        ''' <summary>
        ''' Visible and DockStyle are plain properties, so changing them on a bar that is already
        ''' placed does not move or hide its strip until something calls UpdateLayout. DevExpress
        ''' shows the change at once.
        ''' </summary>
        Public Property Visible As Boolean = True
        Public Property Manager As BarManager
        Public ReadOnly Property OptionsBar As New BarOptions
        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public ReadOnly Property LinksPersistInfo As LinksInfo

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            LinksPersistInfo = New LinksInfo(ItemLinks)
        End Sub

        Public Function AddItem(item As BarItem) As BarItemLink
            Dim l As New BarItemLink(item)
            ItemLinks.Add(l)
            Return l
        End Function

        ''' <summary>The strip of the right kind for where the bar docks, made or remade as needed.</summary>
        Friend Function GetStrip(asStatusBar As Boolean) As ToolStrip
            If Strip Is Nothing OrElse (TypeOf Strip Is StatusStrip) <> asStatusBar Then
                If Strip IsNot Nothing Then
                    BarItemLink.ReleaseTools(Strip.Items)
                    Strip.Parent = Nothing
                End If
                Strip = If(asStatusBar, New StatusStrip, New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden})
                Strip.Name = BarName
                BarItemLink.FillTools(Strip.Items, ItemLinks, False)
            End If
            If Not asStatusBar Then
                Strip.LayoutStyle = If(OptionsBar.MultiLine, ToolStripLayoutStyle.Flow, ToolStripLayoutStyle.HorizontalStackWithOverflow)
            End If
            Return Strip
        End Function

        Private Sub LinksChanged() Implements ILinkOwner.LinksChanged
            If Strip IsNot Nothing Then BarItemLink.FillTools(Strip.Items, ItemLinks, False)
        End Sub

        Private Function OwnerManager() As BarManager Implements ILinkOwner.OwnerManager
            Return Manager
        End Function
    End Class

    ''' <summary>The area at one side of the form where the manager puts its bars.</summary>
    Public Class BarDockControl
        Inherits Control

        Public Property Manager As BarManager
    End Class

    Public Class Bars
        Inherits RangeCollection(Of Bar)

        Private ReadOnly manager As BarManager

        Friend Sub New(manager As BarManager)
            Me.manager = manager
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, bar As Bar)
            bar.Manager = manager
            MyBase.InsertItem(index, bar)
            manager.UpdateLayout()
        End Sub
    End Class

    Public Class BarManagerItems
        Inherits RangeCollection(Of BarItem)

        Private ReadOnly manager As BarManager

        Friend Sub New(manager As BarManager)
            Me.manager = manager
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BarItem)
            item.Manager = manager
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class BarDockControls
        Inherits RangeCollection(Of BarDockControl)

        Private ReadOnly manager As BarManager

        Friend Sub New(manager As BarManager)
            Me.manager = manager
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, dc As BarDockControl)
            dc.Manager = manager
            MyBase.InsertItem(index, dc)
        End Sub
    End Class

    ''' <summary>
    ''' Owns the bars and items of a form. Once Form is set (and after EndInit when the designer
    ''' brackets the set-up with BeginInit/EndInit) each bar's strip goes into the dock control of its
    ''' side: the main menu first, then the others by DockRow. A missing dock control is made and
    ''' added to the form.
    ''' </summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private _form As Control
        Private initializing As Boolean
        Public ReadOnly Property Bars As Bars
        Public ReadOnly Property Items As BarManagerItems
        Public ReadOnly Property DockControls As BarDockControls
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        Public Property MaxItemId As Integer
        Public Property PressedLink As BarItemLink
        Public Event ItemClick As ItemClickEventHandler

        Public Sub New()
            Bars = New Bars(Me)
            Items = New BarManagerItems(Me)
            DockControls = New BarDockControls(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public Property Form As Control
            Get
                Return _form
            End Get
            Set(value As Control)
                _form = value
                UpdateLayout()
            End Set
        End Property

        Private _mainMenu, _statusBar As Bar

        Public Property MainMenu As Bar
            Get
                Return _mainMenu
            End Get
            Set(value As Bar)
                _mainMenu = value
                UpdateLayout()
            End Set
        End Property

        Public Property StatusBar As Bar
            Get
                Return _statusBar
            End Get
            Set(value As Bar)
                _statusBar = value
                If value IsNot Nothing Then value.DockStyle = BarDockStyle.Bottom
                UpdateLayout()
            End Set
        End Property

        Friend Sub RaiseItemClick(e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            initializing = False
            UpdateLayout()
        End Sub

        Friend Sub UpdateLayout()
            If initializing OrElse _form Is Nothing Then Return
            ' Only the four sides are placed. A bar docked None (floating in DevExpress) or
            ' Standalone (shown in a standalone dock control in DevExpress) is not shown at all.
            For Each side In {BarDockStyle.Top, BarDockStyle.Bottom, BarDockStyle.Left, BarDockStyle.Right}
                Dim dock = CType([Enum].Parse(GetType(DockStyle), side.ToString()), DockStyle)
                Dim placed = Bars.Where(Function(b) b.Visible AndAlso b.DockStyle = side).
                                  OrderBy(Function(b) If(b Is _mainMenu, -1, b.DockRow)).ThenBy(Function(b) b.DockCol).ToList()
                If placed.Count = 0 Then Continue For
                Dim dc = DockControls.FirstOrDefault(Function(d) d.Dock = dock)
                If dc Is Nothing Then
                    dc = New BarDockControl With {.Dock = dock}
                    DockControls.Add(dc)
                End If
                If dc.Parent Is Nothing Then _form.Controls.Add(dc)
                dc.Controls.Clear()
                ' Docked children are laid out from the last added, so the first bar goes in last.
                For i As Integer = placed.Count - 1 To 0 Step -1
                    ' Every visible bar docked at the bottom becomes a StatusStrip, not only the
                    ' one set as StatusBar. DevExpress draws only the manager's StatusBar as a
                    ' status bar.
                    Dim strip = placed(i).GetStrip(side = BarDockStyle.Bottom)
                    strip.Dock = If(side = BarDockStyle.Left OrElse side = BarDockStyle.Right, dock, DockStyle.Top)
                    RemoveHandler strip.SizeChanged, AddressOf StripSizeChanged
                    AddHandler strip.SizeChanged, AddressOf StripSizeChanged
                    dc.Controls.Add(strip)
                Next
                FitDock(dc)
            Next
        End Sub

        Private Sub StripSizeChanged(sender As Object, e As EventArgs)
            Dim dc = TryCast(DirectCast(sender, Control).Parent, BarDockControl)
            If dc IsNot Nothing Then FitDock(dc)
        End Sub

        Private Shared Sub FitDock(dc As BarDockControl)
            Dim strips = dc.Controls.Cast(Of Control)()
            If dc.Dock = DockStyle.Left OrElse dc.Dock = DockStyle.Right Then
                dc.Width = strips.Sum(Function(c) c.Width)
            Else
                dc.Height = strips.Sum(Function(c) c.Height)
            End If
        End Sub
    End Class

    Public Class PopupMenuAppearance
        Public ReadOnly Property MenuCaption As New AppearanceObject
    End Class

    ''' <summary>A context menu of links, shown at a screen point.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ILinkOwner, ISupportInitialize

        Private strip As ContextMenuStrip
        Public Property Manager As BarManager
        Public Property Name As String = ""
        Public Property ShowCaption As Boolean
        Public Property MenuCaption As String = ""
        Public ReadOnly Property MenuAppearance As New PopupMenuAppearance
        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public ReadOnly Property LinksPersistInfo As LinksInfo

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            LinksPersistInfo = New LinksInfo(ItemLinks)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public Function AddItem(item As BarItem) As BarItemLink
            Dim l As New BarItemLink(item)
            ItemLinks.Add(l)
            Return l
        End Function

        Public Sub ShowPopup(screenPoint As Point)
            If strip Is Nothing Then strip = New ContextMenuStrip
            BarItemLink.FillTools(strip.Items, ItemLinks, True)
            If ShowCaption AndAlso MenuCaption <> "" Then
                strip.Items.Insert(0, New ToolStripSeparator)
                ' MenuAppearance.MenuCaption is not applied; the caption is a label in the menu's
                ' font made bold. DevExpress draws the caption with that appearance.
                strip.Items.Insert(0, New ToolStripLabel(MenuCaption) With {.Font = New Font(strip.Font, FontStyle.Bold)})
            End If
            strip.Show(screenPoint)
        End Sub

        Private Sub LinksChanged() Implements ILinkOwner.LinksChanged
            If strip IsNot Nothing AndAlso strip.Visible Then BarItemLink.FillTools(strip.Items, ItemLinks, True)
        End Sub

        Private Function OwnerManager() As BarManager Implements ILinkOwner.OwnerManager
            Return Manager
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
