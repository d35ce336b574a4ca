' Stand-in for SandDock docking (TD.SandDock), written from the program's callers: a SandDockManager
' hosts TabbedDocuments as tabs in its DocumentContainer on the owner form, arranged by layout
' systems (splits of tab groups); a DockableWindow docks at a side of the form or floats.
Imports System.Linq
Imports System.Xml.Linq

Namespace TD.SandDock
  Public Enum WindowOpenMethod
    OnScreenActivate = 3
  End Enum
  Public Enum ContainerDockLocation
    Left
    Right
    Top
    Bottom
    Center
  End Enum
  Public Enum DockControlCloseAction
    HideOnly
    Dispose
  End Enum
  Public Enum DocumentOverflowMode
    None
    Menu
  End Enum
  Public Delegate Sub DockControlEventHandler(sender As Object, e As DockControlEventArgs)
  Public Delegate Sub DockControlClosingEventHandler(sender As Object, e As DockControlClosingEventArgs)
  Public Delegate Sub ActiveFilesListEventHandler(sender As Object, e As ActiveFilesListEventArgs)
  Public Delegate Sub ShowControlContextMenuEventHandler(sender As Object, e As ShowControlContextMenuEventArgs)

  Public Class DockControlEventArgs
    Inherits EventArgs
    Private dc As DockControl
    Public Sub New(control As DockControl)
      dc = control
    End Sub
    Public ReadOnly Property DockControl As DockControl
      Get
        Return dc
      End Get
    End Property
  End Class

  Public Class DockControlClosingEventArgs
    Inherits DockControlEventArgs
    Public Sub New(control As DockControl)
      MyBase.New(control)
    End Sub
    ''' <summary>Set by a handler to keep the control open.</summary>
    Public Property Cancel As Boolean
  End Class

  Public Class ShowControlContextMenuEventArgs
    Inherits DockControlEventArgs
    Private p As Point
    ''' <param name="position">in the client coordinates of the control</param>
    Public Sub New(control As DockControl, position As Point)
      MyBase.New(control)
      p = position
    End Sub
    Public ReadOnly Property Position As Point
      Get
        Return p
      End Get
    End Property
  End Class

  Public Class ActiveFilesListEventArgs
    Inherits EventArgs
    Private w As DockControl(), c As Control, p As Point
    Public Sub New(windows As DockControl(), control As Control, position As Point)
      w = windows : c = control : p = position
    End Sub
    Public ReadOnly Property Windows As DockControl()
      Get
        Return w
      End Get
    End Property
    ''' <summary>The tab strip the list was asked from; Position is in its client coordinates.</summary>
    Public ReadOnly Property Control As Control
      Get
        Return c
      End Get
    End Property
    Public ReadOnly Property Position As Point
      Get
        Return p
      End Get
    End Property
  End Class

#Region "Layout systems"
  ''' <summary>A node of a container's layout tree: a split, or a tab group of controls.</summary>
  Public MustInherit Class LayoutSystemBase
    Friend Parent As SplitLayoutSystem
    Friend Owner As DockContainer   ' set on the root only
    Friend View As Control

    Public ReadOnly Property DockContainer As DockContainer
      Get
        Dim l As LayoutSystemBase = Me
        While l.Parent IsNot Nothing
          l = l.Parent
        End While
        Return l.Owner
      End Get
    End Property

    ' Shows a change when the tree is on screen.
    Friend Sub Changed()
      Dim c = DockContainer
      If c IsNot Nothing Then c.Relayout()
    End Sub
  End Class

  ''' <summary>A tab group: its controls share one area, one shown at a time.</summary>
  Public Class ControlLayoutSystem
    Inherits LayoutSystemBase
    Friend ReadOnly L As New List(Of DockControl)
    Friend Selected As DockControl
    Private ReadOnly ctls As DockControlCollection

    Public Sub New()
      ctls = New DockControlCollection(Me)
    End Sub

    Public ReadOnly Property Controls As DockControlCollection
      Get
        Return ctls
      End Get
    End Property

    Public Class DockControlCollection
      Private ReadOnly o As ControlLayoutSystem
      Friend Sub New(owner As ControlLayoutSystem)
        o = owner
      End Sub
      ''' <summary>Moves the control into this group (out of the group it was in).</summary>
      Public Function Add(control As DockControl) As Integer
        Return o.Insert(o.L.Count, control)
      End Function
    End Class

    Friend Function Insert(index As Integer, d As DockControl) As Integer
      Dim old = d.Group
      If old IsNot Nothing Then
        old.Take(d)
        If old IsNot Me Then old.Changed()
      End If
      index = Math.Min(index, L.Count)
      L.Insert(index, d)
      d.Group = Me
      If Selected Is Nothing Then Selected = d
      Changed()
      Return index
    End Function

    ' Removes a control without showing the change yet; the neighbour becomes the selected tab.
    Friend Sub Take(d As DockControl)
      Dim i = L.IndexOf(d)
      If i < 0 Then Return
      L.RemoveAt(i)
      d.Group = Nothing
      If Selected Is d Then Selected = If(L.Count = 0, Nothing, L(Math.Min(i, L.Count - 1)))
    End Sub
  End Class

  Public Class DocumentLayoutSystem
    Inherits ControlLayoutSystem
  End Class

  ''' <summary>Lays its layout systems side by side (SplitMode Vertical) or stacked (Horizontal).</summary>
  Public Class SplitLayoutSystem
    Inherits LayoutSystemBase
    Friend ReadOnly L As New List(Of LayoutSystemBase)
    Private mode As Orientation = Orientation.Horizontal
    Private ReadOnly systems As LayoutSystemBaseCollection

    Public Sub New()
      systems = New LayoutSystemBaseCollection(Me)
    End Sub

    Public Property SplitMode As Orientation
      Get
        Return mode
      End Get
      Set(value As Orientation)
        mode = value
        Changed()
      End Set
    End Property

    Public ReadOnly Property LayoutSystems As LayoutSystemBaseCollection
      Get
        Return systems
      End Get
    End Property

    Public Class LayoutSystemBaseCollection
      Private ReadOnly o As SplitLayoutSystem
      Friend Sub New(owner As SplitLayoutSystem)
        o = owner
      End Sub
      Public Function Add(layoutSystem As LayoutSystemBase) As Integer
        If layoutSystem.Parent IsNot Nothing Then layoutSystem.Parent.L.Remove(layoutSystem)
        layoutSystem.Parent = o
        o.L.Add(layoutSystem)
        o.Changed()
        Return o.L.Count - 1
      End Function
    End Class

    ''' <summary>Removes empty tab groups and splits, and puts the only child of a split in its
    ''' place. True when something changed.</summary>
    Public Function Optimize() As Boolean
      Dim r = Tidy()
      If r Then Changed()
      Return r
    End Function

    Friend Function Tidy() As Boolean
      Dim r = False
      For i = L.Count - 1 To 0 Step -1
        Dim s = TryCast(L(i), SplitLayoutSystem)
        If s IsNot Nothing Then
          r = s.Tidy() Or r
          If s.L.Count = 1 Then
            L(i) = s.L(0) : L(i).Parent = Me : r = True
          ElseIf s.L.Count = 0 Then
            L.RemoveAt(i) : r = True
          End If
        ElseIf CType(L(i), ControlLayoutSystem).L.Count = 0 Then
          L.RemoveAt(i) : r = True
        End If
      Next
      If L.Count = 1 AndAlso TypeOf L(0) Is SplitLayoutSystem Then
        Dim s = CType(L(0), SplitLayoutSystem)
        mode = s.mode : L.Clear() : L.AddRange(s.L)
        For Each k In L : k.Parent = Me : Next
        r = True
      End If
      Return r
    End Function
  End Class
#End Region

#Region "Containers"
  ''' <summary>Shows a layout tree (LayoutSystem) in its area.</summary>
  Public Class DockContainer
    Inherits ContainerControl
    Friend Manager As SandDockManager
    Private root As SplitLayoutSystem

    Public Sub New()
      BackColor = SystemColors.AppWorkspace
      LayoutSystem = New SplitLayoutSystem
    End Sub

    ''' <summary>Setting it shows the new tree; open documents it does not hold join its first tab group.</summary>
    Public Overridable Property LayoutSystem As SplitLayoutSystem
      Get
        Return root
      End Get
      Set(value As SplitLayoutSystem)
        If value Is Nothing Then value = New SplitLayoutSystem
        If value.Parent IsNot Nothing Then value.Parent.L.Remove(value) : value.Parent = Nothing
        If root IsNot Nothing Then root.Owner = Nothing
        root = value
        root.Owner = Me
        If Manager IsNot Nothing Then
          For Each d In Manager.docs
            If d.Group Is Nothing OrElse d.Group.DockContainer IsNot Me Then FirstGroup().Insert(Integer.MaxValue, d)
          Next
        End If
        Relayout()
      End Set
    End Property

    ' The first tab group of the tree; a new one when there is none.
    Friend Function FirstGroup() As ControlLayoutSystem
      Dim g = FindGroup(root)
      If g Is Nothing Then
        g = New DocumentLayoutSystem
        root.LayoutSystems.Add(g)
      End If
      Return g
    End Function

    Private Shared Function FindGroup(l As LayoutSystemBase) As ControlLayoutSystem
      If TypeOf l Is ControlLayoutSystem Then Return CType(l, ControlLayoutSystem)
      For Each k In CType(l, SplitLayoutSystem).L
        Dim g = FindGroup(k)
        If g IsNot Nothing Then Return g
      Next
      Return Nothing
    End Function

    Friend Sub Relayout()
      If IsDisposed OrElse Disposing OrElse root Is Nothing Then Return
      Dim v = Build(root)
      SuspendLayout()
      For Each c In Controls.Cast(Of Control).ToList
        If c IsNot v AndAlso Not TypeOf c Is DockControl Then Controls.Remove(c)
      Next
      v.Dock = DockStyle.Fill
      If v.Parent IsNot Me Then Controls.Add(v)
      ResumeLayout(True)
    End Sub

    ' Makes (or reuses) the control that shows a layout system and its children.
    Private Function Build(l As LayoutSystemBase) As Control
      Dim g = TryCast(l, ControlLayoutSystem)
      If g IsNot Nothing Then
        If g.View Is Nothing Then g.View = New GroupView(g)
        CType(g.View, GroupView).Sync()
        Return g.View
      End If
      Dim s = CType(l, SplitLayoutSystem)
      If s.L.Count = 1 Then Return Build(s.L(0))
      If s.View Is Nothing Then s.View = New SplitView
      Dim sv = CType(s.View, SplitView)
      sv.Mode = s.SplitMode
      Dim views = s.L.Select(Function(k) Build(k)).ToList
      sv.SuspendLayout()
      For Each c In sv.Controls.Cast(Of Control).ToList
        If Not views.Contains(c) Then sv.Controls.Remove(c)
      Next
      For i = 0 To views.Count - 1
        If views(i).Parent IsNot sv Then sv.Controls.Add(views(i))
        views(i).Dock = DockStyle.None
        sv.Controls.SetChildIndex(views(i), i)
      Next
      sv.ResumeLayout(True)
      Return sv
    End Function
  End Class

  ''' <summary>The document area. A document added to its Controls joins its first tab group, so
  ''' adding every document merges them into one group.</summary>
  Public Class DocumentContainer
    Inherits DockContainer

    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
      MyBase.OnControlAdded(e)
      Dim d = TryCast(e.Control, DockControl)
      If d Is Nothing Then Return
      Dim g = FirstGroup()
      g.Insert(0, d)
      If Manager IsNot Nothing Then
        If Not Manager.docs.Contains(d) Then Manager.Register(d)
        If Manager.active IsNot Nothing AndAlso Manager.active.Group Is g Then g.Selected = Manager.active
      End If
      LayoutSystem.Tidy()
      Relayout()
    End Sub
  End Class

  ' Shows the layout systems of a split beside each other or stacked, in equal parts.
  Friend Class SplitView
    Inherits Control
    Friend Mode As Orientation
    Public Sub New()
      BackColor = SystemColors.ControlDark
    End Sub
    Protected Overrides Sub OnLayout(e As LayoutEventArgs)
      Dim n = Controls.Count, gap = 4
      For i = 0 To n - 1
        If Mode = Orientation.Vertical Then
          Dim a = i * (Width + gap) \ n, b = (i + 1) * (Width + gap) \ n - gap
          Controls(i).SetBounds(a, 0, b - a, Height)
        Else
          Dim a = i * (Height + gap) \ n, b = (i + 1) * (Height + gap) \ n - gap
          Controls(i).SetBounds(0, a, Width, b - a)
        End If
      Next
    End Sub
  End Class

  ' Shows a tab group: a tab strip above the selected control.
  Friend Class GroupView
    Inherits Control
    Friend ReadOnly G As ControlLayoutSystem
    Friend ReadOnly Strip As TabStrip
    Private ReadOnly Body As New Panel With {.Dock = DockStyle.Fill}
    Public Sub New(group As ControlLayoutSystem)
      G = group
      Strip = New TabStrip(Me)
      Controls.Add(Body)
      Controls.Add(Strip)
    End Sub
    Friend Sub Sync()
      ' Under Mono a tab that already has a window, moved into a panel that has none yet, keeps its
      ' window where it was (off screen) unless it is visible when the panel gets one: so make it first.
      If Not Body.IsHandleCreated AndAlso G.L.Any(Function(d) d.IsHandleCreated) Then CreateHandle()
      For Each d In G.L
        d.Visible = d Is G.Selected
        d.Dock = DockStyle.Fill
        If d.Parent IsNot Body Then Body.Controls.Add(d)
      Next
      For Each c In Body.Controls.Cast(Of Control).ToList
        If Not G.L.Contains(TryCast(c, DockControl)) Then Body.Controls.Remove(c)
      Next
      Strip.Invalidate()
    End Sub
  End Class

  ' The tabs of a group: a left click activates a tab, a right click asks for its context menu,
  ' and the button at the right end (DocumentOverflow Menu) asks for the list of open documents.
  Friend Class TabStrip
    Inherits Control
    Private ReadOnly v As GroupView
    Private bold As Font
    Public Sub New(view As GroupView)
      v = view
      Dock = DockStyle.Top
      Height = 22
      DoubleBuffered = True
    End Sub

    Private ReadOnly Property Manager As SandDockManager
      Get
        Dim c = v.G.DockContainer
        Return If(c Is Nothing, Nothing, c.Manager)
      End Get
    End Property

    ' Tabs as wide as their bold text, cut to what is left of the strip.
    Private Function TabRects() As List(Of Rectangle)
      If bold Is Nothing OrElse bold.Size <> Font.Size Then bold = New Font(Font, FontStyle.Bold)
      Dim r As New List(Of Rectangle), x = 2, room = Width - If(ButtonRect.IsEmpty, 2, 22)
      For Each d In v.G.L
        Dim w = Math.Min(TextRenderer.MeasureText(d.TabText, bold).Width + 10, Math.Max(30, room - x))
        r.Add(New Rectangle(x, 3, w, Height - 3))
        x += w + 1
      Next
      Return r
    End Function

    Private Function ButtonRect() As Rectangle
      Dim m = Manager
      If m Is Nothing OrElse m.DocumentOverflow <> DocumentOverflowMode.Menu Then Return Rectangle.Empty
      Return New Rectangle(Width - 19, 4, 16, Height - 8)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      Dim gr = e.Graphics, rs = TabRects()
      gr.Clear(SystemColors.Control)
      gr.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1)
      For i = 0 To rs.Count - 1
        Dim d = v.G.L(i), r = rs(i), sel = d Is v.G.Selected
        Using b As New SolidBrush(If(sel, Color.White, SystemColors.ControlLight))
          gr.FillRectangle(b, r)
        End Using
        gr.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width, r.Height - If(sel, 0, 1))
        TextRenderer.DrawText(gr, d.TabText, If(sel, bold, Font), New Rectangle(r.X + 4, r.Y, r.Width - 6, r.Height), SystemColors.ControlText, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
      Next
      Dim br = ButtonRect()
      If Not br.IsEmpty Then
        gr.FillRectangle(SystemBrushes.Control, br)
        gr.DrawRectangle(SystemPens.ControlDark, br)
        Dim cx = br.X + br.Width \ 2, cy = br.Y + br.Height \ 2
        gr.FillPolygon(SystemBrushes.ControlText, {New Point(cx - 4, cy - 2), New Point(cx + 5, cy - 2), New Point(cx, cy + 3)})
      End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      Dim m = Manager, br = ButtonRect()
      If br.Contains(e.Location) Then
        If m IsNot Nothing Then m.OnShowActiveFilesList(New ActiveFilesListEventArgs(m.Documents, Me, New Point(br.Left, br.Bottom)))
        Return
      End If
      Dim rs = TabRects()
      For i = 0 To rs.Count - 1
        If rs(i).Contains(e.Location) Then
          Dim d = v.G.L(i)
          d.Activate()
          If e.Button = MouseButtons.Right AndAlso m IsNot Nothing Then
            m.OnShowControlContextMenu(New ShowControlContextMenuEventArgs(d, d.PointToClient(PointToScreen(e.Location))))
          End If
          Return
        End If
      Next
    End Sub
  End Class
#End Region

#Region "Dock controls"
  ''' <summary>A control that a SandDockManager shows: a tab (TabbedDocument) or a side window
  ''' (DockableWindow). Load is raised when it is first shown.</summary>
  Public Class DockControl
    Inherits ContainerControl
    Public Event Closing As DockControlClosingEventHandler
    Public Event Load As EventHandler
    Friend Group As ControlLayoutSystem
    Private tabTxt As String, border As Rendering.BorderStyle, loaded As Boolean

    Public Property Guid As Guid = Guid.NewGuid
    Public Property Manager As SandDockManager
    Public Overridable Property CloseAction As DockControlCloseAction
    Public Overridable Property PersistState As Boolean = True
    Public Property AllowDockBottom As Boolean = True
    Public Property AllowDockLeft As Boolean = True
    Public Property AllowDockRight As Boolean = True
    Public Property AllowDockTop As Boolean = True
    Public Property AllowFloat As Boolean = True
    Public Property AllowKeyboardFocus As Boolean = True
    Public Property PrimaryControl As Control

    ''' <summary>The text on the tab; Text when not set.</summary>
    Public Overridable Property TabText As String
      Get
        Return If(tabTxt, MyBase.Text)
      End Get
      Set(value As String)
        tabTxt = value
        Redraw()
      End Set
    End Property

    ''' <summary>TabText when no Text is set.</summary>
    Public Overrides Property Text As String
      Get
        Return If(String.IsNullOrEmpty(MyBase.Text), If(tabTxt, ""), MyBase.Text)
      End Get
      Set(value As String)
        MyBase.Text = value
        Redraw()
      End Set
    End Property

    Public Property BorderStyle As Rendering.BorderStyle
      Get
        Return border
      End Get
      Set(value As Rendering.BorderStyle)
        border = value
        If value = Rendering.BorderStyle.Raised3D Then Padding = New Padding(2)
        Invalidate()
      End Set
    End Property

    ''' <summary>The tab group that holds this document; Nothing when it is not open.</summary>
    Public ReadOnly Property LayoutSystem As ControlLayoutSystem
      Get
        Return Group
      End Get
    End Property

    Public Overridable ReadOnly Property IsOpen As Boolean
      Get
        Return Manager IsNot Nothing AndAlso Manager.docs.Contains(Me)
      End Get
    End Property

    Public Overridable ReadOnly Property IsDocked As Boolean
      Get
        Return IsOpen
      End Get
    End Property

    Public ReadOnly Property LastDockedPosition As ContainerDockLocation
      Get
        Return lastPos
      End Get
    End Property
    Friend lastPos As ContainerDockLocation

    ''' <summary>Opens the document as a tab in the group of the active document and activates it.</summary>
    Public Overridable Sub Open()
      If Manager Is Nothing Then Return
      If Not Manager.docs.Contains(Me) Then
        Dim a = Manager.active
        Dim g = If(a IsNot Nothing AndAlso a.Group IsNot Nothing AndAlso a.Group.DockContainer IsNot Nothing, a.Group, Manager.DocumentContainer.FirstGroup())
        g.Insert(Integer.MaxValue, Me)
        Manager.Register(Me)
      End If
      Activate()
    End Sub

    Public Sub Open(openMethod As WindowOpenMethod)
      Open()
    End Sub

    Public Overridable Sub OpenFloating(openMethod As WindowOpenMethod)
      Open()
    End Sub

    Public Overridable Sub OpenDocked(dockLocation As ContainerDockLocation)
      lastPos = dockLocation
      Open()
    End Sub

    ''' <summary>Raises Closing; unless cancelled, takes the control off screen (and disposes it
    ''' with CloseAction Dispose).</summary>
    Public Function Close() As Boolean
      Dim e As New DockControlClosingEventArgs(Me)
      RaiseEvent Closing(Me, e)
      If e.Cancel Then Return False
      Hide_()
      If CloseAction = DockControlCloseAction.Dispose Then Dispose()
      Return True
    End Function

    Friend Overridable Sub Hide_()
      If Manager IsNot Nothing Then Manager.Detach(Me)
    End Sub

    ''' <summary>Shows this tab in its group and makes it the active document.</summary>
    Public Overridable Sub Activate()
      If Group Is Nothing OrElse Manager Is Nothing Then Return
      Group.Selected = Me
      Group.Changed()
      Manager.SetActive(Me)
      Focus()
    End Sub

    ''' <summary>Moves this document into the tab group of existingWindow, after it.</summary>
    Public Sub DockNextTo(existingWindow As DockControl)
      Dim g = existingWindow.Group
      If g Is Nothing OrElse existingWindow Is Me Then Return
      g.Insert(g.L.IndexOf(existingWindow) + 1, Me)
      If Manager IsNot Nothing AndAlso Not Manager.docs.Contains(Me) Then Manager.Register(Me)
    End Sub

    Protected Sub Redraw()
      If Group IsNot Nothing AndAlso Group.View IsNot Nothing Then CType(Group.View, GroupView).Strip.Invalidate()
      Invalidate()
    End Sub

    Protected Overrides Sub OnCreateControl()
      MyBase.OnCreateControl()
      If loaded Then Return
      loaded = True
      RaiseEvent Load(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
      MyBase.OnEnter(e)
      If Group IsNot Nothing AndAlso Manager IsNot Nothing Then Manager.SetActive(Me)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      If border = Rendering.BorderStyle.Raised3D Then ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Raised)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
      Dim f = If(Manager Is Nothing, Nothing, Manager.OwnerForm)
      If disposing AndAlso (f Is Nothing OrElse Not (f.Disposing OrElse f.IsDisposed)) Then Hide_()
      MyBase.Dispose(disposing)
    End Sub
  End Class

  Public Class TabbedDocument
    Inherits DockControl
  End Class

  ''' <summary>A window docked at a side of the owner form (with a splitter) or floating in its own
  ''' form. Its caption has a close button; a double click on the caption floats or docks it.</summary>
  Public Class DockableWindow
    Inherits DockControl
    Private isOpen_ As Boolean, docked As Boolean = True
    Private splitter As Splitter, floatForm As Form
    Private Const Cap As Integer = 20

    Public Sub New()
      Padding = New Padding(0, Cap, 0, 0)
      SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Overrides ReadOnly Property IsOpen As Boolean
      Get
        Return isOpen_
      End Get
    End Property

    ''' <summary>True when docked, or closed after being docked.</summary>
    Public Overrides ReadOnly Property IsDocked As Boolean
      Get
        Return docked
      End Get
    End Property

    Public Overrides Sub Open()
      If docked Then OpenDocked(lastPos) Else OpenFloating(WindowOpenMethod.OnScreenActivate)
    End Sub

    Public Overrides Sub OpenDocked(dockLocation As ContainerDockLocation)
      Dim f = If(Manager Is Nothing, Nothing, Manager.OwnerForm)
      If f Is Nothing Then Return
      Unhost()
      Dock = If(dockLocation = ContainerDockLocation.Right, DockStyle.Right, If(dockLocation = ContainerDockLocation.Top, DockStyle.Top, If(dockLocation = ContainerDockLocation.Bottom, DockStyle.Bottom, DockStyle.Left)))
      If splitter Is Nothing Then splitter = New Splitter
      splitter.Dock = Dock
      f.Controls.Add(Me)
      f.Controls.Add(splitter)
      ' Docking goes from the back of the z-order: the window, then its splitter, then the document area.
      f.Controls.SetChildIndex(Me, 0)
      f.Controls.SetChildIndex(splitter, 0)
      Manager.DocumentContainer.BringToFront()
      Visible = True
      isOpen_ = True : docked = True : lastPos = dockLocation
    End Sub

    Public Overrides Sub OpenFloating(openMethod As WindowOpenMethod)
      Dim f = If(Manager Is Nothing, Nothing, Manager.OwnerForm)
      If f Is Nothing Then Return
      Dim sz = Size
      Unhost()
      floatForm = New Form With {.FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False, .Text = TabText,
        .StartPosition = FormStartPosition.Manual, .Location = f.Location + New Size(60, 60), .ClientSize = sz, .Owner = f}
      AddHandler floatForm.FormClosing, Sub(s, e)
                                          e.Cancel = True
                                          Close()
                                        End Sub
      Dock = DockStyle.Fill
      floatForm.Controls.Add(Me)
      Visible = True
      floatForm.Show()
      isOpen_ = True : docked = False
    End Sub

    ' Takes the window off the form (and its splitter) or out of its floating form.
    Private Sub Unhost()
      If splitter IsNot Nothing AndAlso splitter.Parent IsNot Nothing Then splitter.Parent.Controls.Remove(splitter)
      If Parent IsNot Nothing Then Parent.Controls.Remove(Me)
      If floatForm IsNot Nothing Then
        Dim ff = floatForm
        floatForm = Nothing
        ff.Dispose()
      End If
    End Sub

    Friend Overrides Sub Hide_()
      If isOpen_ Then Unhost()
      isOpen_ = False
    End Sub

    Public Overrides Sub Activate()
      Focus()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      Dim r As New Rectangle(0, 0, Width, Cap)
      e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, r)
      TextRenderer.DrawText(e.Graphics, TabText, Font, New Rectangle(4, 0, Width - Cap - 4, Cap), SystemColors.ActiveCaptionText, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
      TextRenderer.DrawText(e.Graphics, "x", Font, New Rectangle(Width - Cap, 0, Cap, Cap), SystemColors.ActiveCaptionText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      If e.Y >= Cap Then Return
      If e.Clicks = 2 Then
        If docked Then OpenFloating(WindowOpenMethod.OnScreenActivate) Else OpenDocked(lastPos)
      ElseIf e.X >= Width - Cap Then
        Close()
      End If
    End Sub
  End Class
#End Region

  ''' <summary>Hosts TabbedDocuments opened with it in its DocumentContainer (docked Fill on
  ''' OwnerForm) and keeps track of the open and the active one.</summary>
  Public Class SandDockManager
    Inherits Component
    Implements IMessageFilter
    Public Event DockControlActivated As DockControlEventHandler
    Public Event DockControlAdded As DockControlEventHandler
    Public Event DockControlRemoved As DockControlEventHandler
    Public Event ShowActiveFilesList As ActiveFilesListEventHandler
    Public Event ShowControlContextMenu As ShowControlContextMenuEventHandler
    Friend ReadOnly docs As New List(Of DockControl)
    Friend active As DockControl
    Private ReadOnly container_ As New DocumentContainer
    Private form_ As Form, overflow As DocumentOverflowMode = DocumentOverflowMode.Menu

    Public Sub New()
      container_.Manager = Me
      Application.AddMessageFilter(Me)
    End Sub

    ' A mouse press anywhere in a document makes it the active one.
    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
      If m.Msg <> &H201 AndAlso m.Msg <> &H204 Then Return False
      Dim c = Control.FromChildHandle(m.HWnd)
      While c IsNot Nothing AndAlso Not (TypeOf c Is DockControl AndAlso docs.Contains(CType(c, DockControl)))
        c = c.Parent
      End While
      If c IsNot Nothing Then SetActive(CType(c, DockControl))
      Return False
    End Function

    Public Sub New(container As IContainer)
      Me.New()
      container.Add(Me)
    End Sub

    ''' <summary>Setting it puts the document area on the form, filling what other docked controls leave.</summary>
    Public Property OwnerForm As Form
      Get
        Return form_
      End Get
      Set(value As Form)
        form_ = value
        container_.Dock = DockStyle.Fill
        value.Controls.Add(container_)
        container_.BringToFront()
      End Set
    End Property

    ''' <summary>With PersistState, puts the documents into GetLayout.</summary>
    Public Property SerializeTabbedDocuments As Boolean

    Public Property DocumentOverflow As DocumentOverflowMode
      Get
        Return overflow
      End Get
      Set(value As DocumentOverflowMode)
        overflow = value
        container_.Invalidate(True)
      End Set
    End Property

    Public ReadOnly Property DocumentContainer As DocumentContainer
      Get
        Return container_
      End Get
    End Property

    Public ReadOnly Property ActiveTabbedDocument As DockControl
      Get
        Return active
      End Get
    End Property

    ''' <summary>The open documents, in the order they were opened.</summary>
    Public ReadOnly Property Documents As DockControl()
      Get
        Return docs.ToArray
      End Get
    End Property

    Friend Sub Register(d As DockControl)
      docs.Add(d)
      RaiseEvent DockControlAdded(Me, New DockControlEventArgs(d))
    End Sub

    ' Takes a closed or disposed document out of its group and the list.
    Friend Sub Detach(d As DockControl)
      Dim g = d.Group
      If g IsNot Nothing Then g.Take(d)
      Dim was = docs.Remove(d)
      If container_.IsDisposed OrElse container_.Disposing Then Return
      If g IsNot Nothing Then g.Changed()
      If Not was Then Return
      If active Is d Then
        active = Nothing
        Dim n = If(g IsNot Nothing AndAlso g.Selected IsNot Nothing, g.Selected, docs.LastOrDefault)
        If n IsNot Nothing Then n.Activate()
      End If
      RaiseEvent DockControlRemoved(Me, New DockControlEventArgs(d))
    End Sub

    Friend Sub SetActive(d As DockControl)
      If active Is d Then Return
      active = d
      RaiseEvent DockControlActivated(Me, New DockControlEventArgs(d))
    End Sub

    Friend Sub OnShowActiveFilesList(e As ActiveFilesListEventArgs)
      RaiseEvent ShowActiveFilesList(Me, e)
    End Sub

    Friend Sub OnShowControlContextMenu(e As ShowControlContextMenuEventArgs)
      RaiseEvent ShowControlContextMenu(Me, e)
    End Sub

    ''' <summary>The arrangement of the documents as XML: a Layout element holding Split and
    ''' Document elements, with a Control element (Guid attribute) for each document.</summary>
    Public Function GetLayout() As String
      Return <Layout Active=<%= If(active Is Nothing, "", active.Guid.ToString) %>>
               <%= ToXml(container_.LayoutSystem) %>
             </Layout>.ToString
    End Function

    Private Function ToXml(l As LayoutSystemBase) As XElement
      Dim g = TryCast(l, ControlLayoutSystem)
      If g IsNot Nothing Then
        Return <Document Selected=<%= If(g.Selected Is Nothing, "", g.Selected.Guid.ToString) %>>
                 <%= From d In g.L Where SerializeTabbedDocuments AndAlso d.PersistState Select <Control Guid=<%= d.Guid.ToString %>/> %>
               </Document>
      End If
      Dim s = CType(l, SplitLayoutSystem)
      Return <Split SplitMode=<%= s.SplitMode.ToString %>><%= From k In s.L Select ToXml(k) %></Split>
    End Function

    ''' <summary>Arranges the open documents named in XML from GetLayout as it describes.</summary>
    Public Sub SetLayout(layout As String)
      Dim x = XDocument.Parse(layout).Descendants("Layout").FirstOrDefault
      If x Is Nothing Then Return
      Dim root = TryCast(FromXml(x.Elements.FirstOrDefault), SplitLayoutSystem)
      If root Is Nothing Then Return
      root.Tidy()
      container_.LayoutSystem = root
      Dim a = docs.FirstOrDefault(Function(d) d.Guid.ToString = x.@Active)
      If a IsNot Nothing Then a.Activate()
    End Sub

    Private Function FromXml(e As XElement) As LayoutSystemBase
      If e Is Nothing Then Return Nothing
      If e.Name = "Split" Then
        Dim s As New SplitLayoutSystem
        s.SplitMode = CType([Enum].Parse(GetType(Orientation), e.@SplitMode), Orientation)
        For Each k In e.Elements
          Dim l = FromXml(k)
          If l IsNot Nothing Then s.LayoutSystems.Add(l)
        Next
        Return s
      ElseIf e.Name = "Document" Then
        Dim g As New DocumentLayoutSystem
        For Each c In e.<Control>
          Dim d = docs.FirstOrDefault(Function(o) o.Guid.ToString = c.@Guid)
          If d IsNot Nothing Then g.Controls.Add(d)
        Next
        Dim sel = g.L.FirstOrDefault(Function(o) o.Guid.ToString = e.@Selected)
        If sel IsNot Nothing Then g.Selected = sel
        Return g
      End If
      Return Nothing
    End Function
  End Class
End Namespace

Namespace TD.SandDock.Rendering
  Public Enum BorderStyle
    Raised3D = 3
  End Enum
End Namespace
