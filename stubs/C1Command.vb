' C1Command: a small working stand-in for the ComponentOne control library of that name, written
' from the program's own calls, because no package registry here serves it. Only the topic bar
' that the settings form uses is here: a panel that draws each page's title with its visible
' links under it, shows a link's tool tip and raises LinkClick when a link is clicked.

Imports System.Collections.ObjectModel

Namespace C1.Win.C1Command

    Public Enum VisualStyle
        Custom
        System
    End Enum

    Public Class C1TopicLink
        Friend Page As C1TopicPage
        Private _text As String = ""
        Private _visible As Boolean = True

        Public Property ToolTipText As String = ""

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Changed()
            End Set
        End Property

        Private Sub Changed()
            If Page IsNot Nothing AndAlso Page.Bar IsNot Nothing Then Page.Bar.Invalidate()
        End Sub
    End Class

    Public Class C1TopicLinkCollection
        Inherits Collection(Of C1TopicLink)
        Private ReadOnly _page As C1TopicPage

        Friend Sub New(page As C1TopicPage)
            _page = page
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As C1TopicLink)
            MyBase.InsertItem(index, item)
            item.Page = _page
            If _page.Bar IsNot Nothing Then _page.Bar.Invalidate()
        End Sub
    End Class

    Public Class C1TopicPage
        Friend Bar As C1TopicBar
        Public ReadOnly Property Links As C1TopicLinkCollection
        Public Property Text As String = ""
        ''' <summary>
        ''' Each page's ImageList is stored but never drawn from in this stub, whereas C1TopicBar
        ''' shows link images taken from its image lists.
        ''' </summary>
        Public Property ImageList As ImageList
        ' A special page has its title drawn in the highlight colours.
        Public Property SpecialStyle As Boolean

        Public Sub New()
            Links = New C1TopicLinkCollection(Me)
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                If Bar Is Nothing Then Return -1
                Return Bar.Pages.IndexOf(Me)
            End Get
        End Property
    End Class

    Public Class C1TopicPageCollection
        Inherits Collection(Of C1TopicPage)
        Private ReadOnly _bar As C1TopicBar

        Friend Sub New(bar As C1TopicBar)
            _bar = bar
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As C1TopicPage)
            MyBase.InsertItem(index, item)
            item.Bar = _bar
            _bar.Invalidate()
        End Sub
    End Class

    Public Class C1TopicBarClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Page As C1TopicPage
        Public ReadOnly Property Link As C1TopicLink

        Public Sub New(page As C1TopicPage, link As C1TopicLink)
            Me.Page = page
            Me.Link = link
        End Sub
    End Class

    Public Class C1TopicBar
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Property Pages As C1TopicPageCollection
        Public Property ImageList As ImageList
        ''' <summary>
        ''' Neither visual style setting changes the drawing here, which always uses system colours,
        ''' unlike C1TopicBar, where the visual style picks the bar's look.
        ''' </summary>
        Public Property VisualStyle As VisualStyle = VisualStyle.System
        Public Property VisualStyleBase As VisualStyle = VisualStyle.System
        Public Event LinkClick(sender As Object, e As C1TopicBarClickEventArgs)

        Private _pagePadding As New Padding(8)
        Private ReadOnly _tip As New ToolTip()
        Private _hot As C1TopicLink

        Public Sub New()
            Pages = New C1TopicPageCollection(Me)
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Public Property PagePadding As Padding
            Get
                Return _pagePadding
            End Get
            Set(value As Padding)
                _pagePadding = value
                Invalidate()
            End Set
        End Property

        ' One entry per drawn line: a page title (Link is Nothing) or one of its visible links.
        Private Structure Item
            Public Page As C1TopicPage
            Public Link As C1TopicLink
            Public Bounds As Rectangle
        End Structure

        Private Function LayoutItems() As List(Of Item)
            Dim items As New List(Of Item)
            Dim lineH As Integer = Font.Height + 8
            Dim x As Integer = _pagePadding.Left + AutoScrollPosition.X
            Dim w As Integer = Math.Max(1, ClientSize.Width - _pagePadding.Horizontal)
            Dim y As Integer = _pagePadding.Top + AutoScrollPosition.Y
            For Each p As C1TopicPage In Pages
                items.Add(New Item With {.Page = p, .Bounds = New Rectangle(x, y, w, lineH)})
                y += lineH + 4
                For Each l As C1TopicLink In p.Links
                    If Not l.Visible Then Continue For
                    items.Add(New Item With {.Page = p, .Link = l, .Bounds = New Rectangle(x, y, w, lineH)})
                    y += lineH
                Next
                y += _pagePadding.Vertical
            Next
            Return items
        End Function

        Private Function LinkAt(pt As Point) As Item
            For Each it As Item In LayoutItems()
                If it.Link IsNot Nothing AndAlso it.Bounds.Contains(pt) Then Return it
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim items As List(Of Item) = LayoutItems()
            ' Each page gets a light box behind its title and links.
            For Each p As C1TopicPage In Pages
                Dim box As Rectangle = Rectangle.Empty
                For Each it As Item In items
                    If it.Page Is p Then box = If(box.IsEmpty, it.Bounds, Rectangle.Union(box, it.Bounds))
                Next
                If box.IsEmpty Then Continue For
                box.Height += 4
                g.FillRectangle(SystemBrushes.Window, box)
                g.DrawRectangle(SystemPens.ControlDark, box)
            Next
            Using bold As New Font(Font, FontStyle.Bold), under As New Font(Font, FontStyle.Underline)
                For Each it As Item In items
                    Dim r As Rectangle = it.Bounds
                    Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
                    If it.Link Is Nothing Then
                        Dim back As Color = If(it.Page.SpecialStyle, SystemColors.Highlight, SystemColors.Control)
                        Dim fore As Color = If(it.Page.SpecialStyle, SystemColors.HighlightText, SystemColors.ControlText)
                        Using b As New SolidBrush(back)
                            g.FillRectangle(b, r)
                        End Using
                        r.Inflate(-6, 0)
                        TextRenderer.DrawText(g, it.Page.Text, bold, r, fore, flags)
                    Else
                        r.X += 14
                        r.Width -= 14
                        TextRenderer.DrawText(g, it.Link.Text, If(it.Link Is _hot, under, Font), r, SystemColors.HotTrack, flags)
                    End If
                Next
            End Using
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim link As C1TopicLink = LinkAt(e.Location).Link
            If link Is _hot Then Return
            _hot = link
            Cursor = If(link Is Nothing, Cursors.Default, Cursors.Hand)
            If link Is Nothing OrElse String.IsNullOrEmpty(link.ToolTipText) Then
                _tip.Hide(Me)
            Else
                _tip.Show(link.ToolTipText, Me, e.X, e.Y + 20)
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            _hot = Nothing
            Cursor = Cursors.Default
            _tip.Hide(Me)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Only links respond to clicks in this stub. Clicking a page title does not collapse or
        ''' expand the page, as it does in C1TopicBar.
        ''' </summary>
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim it As Item = LinkAt(e.Location)
            If it.Link IsNot Nothing Then RaiseEvent LinkClick(Me, New C1TopicBarClickEventArgs(it.Page, it.Link))
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
