Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Namespace Quasavel
    ''' <summary>
    ''' Shows a tree of objects in a virtual-mode ListView, one row per visible node; set up by
    ''' Extensions.SetTreeExtender and refilled by Extensions.RebuildTree.
    ''' </summary>
    Friend NotInheritable Class ListViewTreeExtender
        Private Const NoGlyph As Integer = 0
        Private Const CollapsedGlyph As Integer = 1
        Private Const ExpandedGlyph As Integer = 2

        Private Class Node
            Public ReadOnly Value As Object
            Public ReadOnly Parent As Node
            Public ReadOnly Level As Integer
            Public Expanded As Boolean
            Private _Children As List(Of Node)

            Public Sub New(ByVal Value As Object, ByVal Parent As Node, ByVal Expanded As Boolean)
                Me.Value = Value
                Me.Parent = Parent
                Me.Level = If(Parent Is Nothing, 0, Parent.Level + 1)
                Me.Expanded = Expanded
            End Sub

            Public ReadOnly Property ChildrenLoaded As Boolean
                Get
                    Return _Children IsNot Nothing
                End Get
            End Property

            ''' <summary>
            ''' Asked of GetChildren once, the first time they are needed.
            ''' </summary>
            Public Function Children(ByVal Owner As ListViewTreeExtender) As List(Of Node)
                If _Children Is Nothing Then
                    _Children = Owner.MakeNodes(Owner._GetChildren(Value), Me)
                End If
                Return _Children
            End Function
        End Class

        Private Shared ReadOnly Extenders As New ConditionalWeakTable(Of ListView, ListViewTreeExtender)

        Private ReadOnly _ListView As ListView
        Private ReadOnly _DefaultExpanded As Boolean
        Private ReadOnly _GetChildren As Func(Of Object, IEnumerable)
        Private ReadOnly _GetItem As Func(Of Object, ListViewItem)
        Private ReadOnly _NodeExpanded As Action(Of Object)
        Private ReadOnly _NodeCollapsed As Action(Of Object)
        Private _Roots As List(Of Node)
        Private ReadOnly _Rows As New List(Of Node)

        Public Shared Sub Attach(ByVal ListView As ListView, ByVal Roots As IEnumerable, ByVal Expanded As Boolean, ByVal GetChildren As Func(Of Object, IEnumerable), ByVal GetItem As Func(Of Object, ListViewItem), ByVal NodeExpanded As Action(Of Object), ByVal NodeCollapsed As Action(Of Object))
            Extenders.Add(ListView, New ListViewTreeExtender(ListView, Roots, Expanded, GetChildren, GetItem, NodeExpanded, NodeCollapsed))
        End Sub

        Public Shared Function [Get](ByVal ListView As ListView) As ListViewTreeExtender
            Dim Extender As ListViewTreeExtender = Nothing
            If Not Extenders.TryGetValue(ListView, Extender) Then
                Throw New InvalidOperationException("SetTreeExtender has not been called on this ListView.")
            End If
            Return Extender
        End Function

        Private Sub New(ByVal ListView As ListView, ByVal Roots As IEnumerable, ByVal Expanded As Boolean, ByVal GetChildren As Func(Of Object, IEnumerable), ByVal GetItem As Func(Of Object, ListViewItem), ByVal NodeExpanded As Action(Of Object), ByVal NodeCollapsed As Action(Of Object))
            _ListView = ListView
            _DefaultExpanded = Expanded
            _GetChildren = GetChildren
            _GetItem = GetItem
            _NodeExpanded = NodeExpanded
            _NodeCollapsed = NodeCollapsed
            _Roots = MakeNodes(Roots, Nothing)

            ListView.SmallImageList = CreateGlyphs()
            ListView.VirtualMode = True
            AddHandler ListView.RetrieveVirtualItem, AddressOf RetrieveVirtualItem
            AddHandler ListView.MouseDown, AddressOf MouseDown
            AddHandler ListView.MouseDoubleClick, AddressOf MouseDoubleClick
            AddHandler ListView.KeyDown, AddressOf KeyDown
            UpdateRows()
        End Sub

        Private Function MakeNodes(ByVal Values As IEnumerable, ByVal Parent As Node) As List(Of Node)
            Dim Nodes As New List(Of Node)
            If Values IsNot Nothing Then
                For Each Value As Object In Values
                    Nodes.Add(New Node(Value, Parent, _DefaultExpanded))
                Next
            End If
            Return Nodes
        End Function

        Public Sub Rebuild(ByVal Roots As IEnumerable, ByVal ResetState As Boolean, ByVal SameNode As Func(Of Object, Object, Boolean))
            Dim Selected As HashSet(Of Node) = SelectedNodes()
            Dim OldRoots As List(Of Node) = _Roots
            _Roots = MakeNodes(Roots, Nothing)
            Dim NewSelected As New HashSet(Of Node)
            If Not ResetState Then
                Match(_Roots, OldRoots, If(SameNode, Function(NewObj As Object, OldObj As Object) Object.Equals(NewObj, OldObj)), Selected, NewSelected)
            End If
            UpdateRows(NewSelected)
        End Sub

        ''' <summary>
        ''' Carries expanded state and selection from each matched old node to its new node, then
        ''' does the same for their children where the old ones were ever loaded.
        ''' </summary>
        Private Sub Match(ByVal NewNodes As List(Of Node), ByVal OldNodes As List(Of Node), ByVal SameNode As Func(Of Object, Object, Boolean), ByVal Selected As HashSet(Of Node), ByVal NewSelected As HashSet(Of Node))
            For Each NewNode As Node In NewNodes
                Dim OldNode As Node = OldNodes.FirstOrDefault(Function(N) SameNode(NewNode.Value, N.Value))
                If OldNode Is Nothing Then Continue For
                NewNode.Expanded = OldNode.Expanded
                If Selected.Contains(OldNode) Then NewSelected.Add(NewNode)
                If OldNode.ChildrenLoaded Then
                    Match(NewNode.Children(Me), OldNode.Children(Me), SameNode, Selected, NewSelected)
                End If
            Next
        End Sub

        Private Function SelectedNodes() As HashSet(Of Node)
            Dim Nodes As New HashSet(Of Node)
            For Each Index As Integer In _ListView.SelectedIndices
                If Index < _Rows.Count Then Nodes.Add(_Rows(Index))
            Next
            Return Nodes
        End Function

        Private Sub UpdateRows()
            UpdateRows(SelectedNodes())
        End Sub

        ''' <summary>
        ''' Lists the visible nodes depth first and selects again those of Selected still shown.
        ''' </summary>
        Private Sub UpdateRows(ByVal Selected As HashSet(Of Node))
            _ListView.SelectedIndices.Clear()
            _Rows.Clear()
            AddRows(_Roots)
            _ListView.VirtualListSize = _Rows.Count
            For i As Integer = 0 To _Rows.Count - 1
                If Selected.Contains(_Rows(i)) Then _ListView.SelectedIndices.Add(i)
            Next
            _ListView.Invalidate()
        End Sub

        Private Sub AddRows(ByVal Nodes As List(Of Node))
            For Each Node As Node In Nodes
                _Rows.Add(Node)
                If Node.Expanded Then AddRows(Node.Children(Me))
            Next
        End Sub

        Private Function HasChildren(ByVal Node As Node) As Boolean
            Return Node.Children(Me).Count > 0
        End Function

        Private Sub SetExpanded(ByVal Node As Node, ByVal Expanded As Boolean)
            If Node.Expanded = Expanded OrElse Not HasChildren(Node) Then Return
            Node.Expanded = Expanded
            UpdateRows()
            Dim Callback As Action(Of Object) = If(Expanded, _NodeExpanded, _NodeCollapsed)
            If Callback IsNot Nothing Then Callback(Node.Value)
        End Sub

        Private Sub SelectNode(ByVal Node As Node)
            Dim Index As Integer = _Rows.IndexOf(Node)
            _ListView.SelectedIndices.Clear()
            _ListView.SelectedIndices.Add(Index)
            _ListView.FocusedItem = _ListView.Items(Index)
            _ListView.EnsureVisible(Index)
        End Sub

        Private Sub RetrieveVirtualItem(ByVal sender As Object, ByVal e As RetrieveVirtualItemEventArgs)
            Dim Node As Node = _Rows(e.ItemIndex)
            Dim Item As ListViewItem = _GetItem(Node.Value)
            Item.IndentCount = Node.Level
            Item.ImageIndex = If(Not HasChildren(Node), NoGlyph, If(Node.Expanded, ExpandedGlyph, CollapsedGlyph))
            e.Item = Item
        End Sub

        Private Function NodeAt(ByVal Location As Point, ByRef OnGlyph As Boolean) As Node
            Dim Item As ListViewItem = _ListView.GetItemAt(Location.X, Location.Y)
            If Item Is Nothing OrElse Item.Index < 0 OrElse Item.Index >= _Rows.Count Then Return Nothing
            OnGlyph = _ListView.GetItemRect(Item.Index, ItemBoundsPortion.Icon).Contains(Location)
            Return _Rows(Item.Index)
        End Function

        Private Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim OnGlyph As Boolean
            Dim Node As Node = NodeAt(e.Location, OnGlyph)
            If e.Button = MouseButtons.Left AndAlso Node IsNot Nothing AndAlso OnGlyph Then
                SetExpanded(Node, Not Node.Expanded)
            End If
        End Sub

        Private Sub MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim OnGlyph As Boolean
            Dim Node As Node = NodeAt(e.Location, OnGlyph)
            If e.Button = MouseButtons.Left AndAlso Node IsNot Nothing AndAlso Not OnGlyph Then
                SetExpanded(Node, Not Node.Expanded)
            End If
        End Sub

        ''' <summary>
        ''' Right expands, or steps into an expanded node's first child; Left collapses, or steps
        ''' up to the parent; + and - expand and collapse.
        ''' </summary>
        Private Sub KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If _ListView.SelectedIndices.Count = 0 Then Return
            Dim Index As Integer = _ListView.SelectedIndices(0)
            If Index >= _Rows.Count Then Return
            Dim Node As Node = _Rows(Index)
            Select Case e.KeyCode
                Case Keys.Right
                    If Not HasChildren(Node) Then Return
                    If Node.Expanded Then
                        SelectNode(Node.Children(Me)(0))
                    Else
                        SetExpanded(Node, True)
                    End If
                Case Keys.Left
                    If Node.Expanded AndAlso HasChildren(Node) Then
                        SetExpanded(Node, False)
                    ElseIf Node.Parent IsNot Nothing Then
                        SelectNode(Node.Parent)
                    Else
                        Return
                    End If
                Case Keys.Add, Keys.Oemplus
                    SetExpanded(Node, True)
                Case Keys.Subtract, Keys.OemMinus
                    SetExpanded(Node, False)
                Case Else
                    Return
            End Select
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Blank, collapsed (+) and expanded (-) glyphs, a boxed sign in a 16 x 16 image.
        ''' </summary>
        Private Shared Function CreateGlyphs() As ImageList
            Dim Glyphs As New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
            For Glyph As Integer = NoGlyph To ExpandedGlyph
                Dim Bmp As New Bitmap(16, 16)
                If Glyph <> NoGlyph Then
                    Using g As Graphics = Graphics.FromImage(Bmp)
                        g.FillRectangle(Brushes.White, 3, 3, 9, 9)
                        g.DrawRectangle(Pens.Gray, 3, 3, 9, 9)
                        g.DrawLine(Pens.Black, 5, 8, 10, 8)
                        If Glyph = CollapsedGlyph Then g.DrawLine(Pens.Black, 8, 5, 8, 10)
                    End Using
                End If
                Glyphs.Images.Add(Bmp)
            Next
            Return Glyphs
        End Function
    End Class
End Namespace
