' Keeps a tree of RowNode rows in step with one flat RowList that holds every row in depth-first
' order. Each RowNode's collection wraps its Children list, so adding or removing a child also
' updates parent links, depth, sibling links, sibling RowIndex values and descendant counts. It
' also inserts into or removes from RowList the whole subtree and renumbers each row's
' RowListIndex. Helpers run in a fixed order because later ones read values set by earlier ones.
Namespace UTSModule.Station
    Public Class RowNodeCollection
        Implements IList

        Private ReadOnly _owner As RowNode

        Friend Sub New(node As RowNode)
            _owner = node
        End Sub

        ''' <summary>
        ''' A value that cannot be cast to RowNode returns -1 and leaves the tree and RowList
        ''' unchanged.
        ''' </summary>
        Public Function Add(value As Object) As Integer Implements IList.Add
            Dim pNode As RowNode
            Try
                pNode = CType(value, RowNode)
            Catch ex As Exception
                Return -1
            End Try
            ' The node goes last among its siblings, so its RowIndex is the new last index and no
            ' sibling needs renumbering.
            _owner.Children.Add(pNode)
            pNode.HeadNode = _owner.HeadNode
            pNode.ParentNode = _owner
            pNode.RowLever = _owner.RowLever + 1
            pNode.RowIndex = _owner.Children.Count - 1
            pNode.RowList = _owner.RowList
            ' Counts must be updated before RowList placement, because GetRowListIndex reads the
            ' previous sibling's AllChildCount.
            AddNodeUpdateStationPlan(pNode)
            AddNodeUpdateAllChildCount(pNode)
            AddNodeUpdatePrevNode(pNode)
            ' A child added at the end has no next sibling.
            pNode.NextNode = Nothing
            AddNodeUpdateRowList(_owner, pNode)
            AddNodeUpdateRowListIndex(pNode)
            Return pNode.RowIndex
        End Function

        ''' <summary>
        ''' Unlike Add, an inserted node may have siblings after it, so both sibling links are
        ''' rebuilt and the following RowIndex values are shifted up.
        ''' </summary>
        Public Sub Insert(index As Integer, value As Object) Implements IList.Insert
            Dim pNode As RowNode = CType(value, RowNode)
            _owner.Children.Insert(index, pNode)
            pNode.HeadNode = _owner.HeadNode
            pNode.ParentNode = _owner
            pNode.RowLever = _owner.RowLever + 1
            pNode.RowIndex = index
            pNode.RowList = _owner.RowList
            AddNodeUpdateStationPlan(pNode)
            AddNodeUpdateAllChildCount(pNode)
            AddNodeUpdatePrevNode(pNode)
            AddNodeUpdateNextNode(pNode)
            AddNodeUpdateRowIndex(pNode)
            AddNodeUpdateRowList(_owner, pNode)
            AddNodeUpdateRowListIndex(pNode)
        End Sub

        Public Sub Remove(value As Object) Implements IList.Remove
            Dim pNode As RowNode = CType(value, RowNode)
            ' The removed node keeps its own PrevNode, NextNode, RowIndex and RowListIndex, and
            ' the helpers below rely on those stale values.
            _owner.Children.Remove(pNode)
            DelNodeUpdateAllChildCount(pNode)
            If pNode.PrevNode IsNot Nothing Then
                pNode.PrevNode.NextNode = pNode.NextNode
            End If
            If pNode.NextNode IsNot Nothing Then
                pNode.NextNode.PrevNode = pNode.PrevNode
            End If
            ' Renumbering starts from the removed node's old next sibling, which takes over the
            ' removed node's RowIndex.
            DelNodeUpdateRowIndex(pNode)
            DelNodeUpdateRowList(pNode)
            DelNodeUpdateRowListIndex(pNode)
        End Sub

        ''' <summary>
        ''' Same steps as Remove, but the node is looked up by position before it leaves Children.
        ''' </summary>
        Public Sub RemoveAt(index As Integer) Implements IList.RemoveAt
            Dim pNode As RowNode = _owner.Children(index)
            _owner.Children.RemoveAt(index)
            DelNodeUpdateAllChildCount(pNode)
            If pNode.PrevNode IsNot Nothing Then
                pNode.PrevNode.NextNode = pNode.NextNode
            End If
            If pNode.NextNode IsNot Nothing Then
                pNode.NextNode.PrevNode = pNode.PrevNode
            End If
            DelNodeUpdateRowIndex(pNode)
            DelNodeUpdateRowList(pNode)
            DelNodeUpdateRowListIndex(pNode)
        End Sub

        ''' <summary>
        ''' Only descendants are taken out of RowList; the owner row itself stays. The helpers still
        ''' read the owner's old AllChildCount, so it is zeroed only at the end.
        ''' </summary>
        Public Sub Clear() Implements IList.Clear
            'Clear
            _owner.Children.Clear()
            'DelUpdateAllChildCount
            DelNodeUpdateAllChildCount(_owner, False)
            'DelNodeUpdateRowList
            DelNodeUpdateRowList(_owner, False)
            'DelNodeUpdateRowListIndex
            DelNodeUpdateRowListIndex(_owner, False)
            _owner.AllChildCount = 0
        End Sub

        Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            _owner.Children.CopyTo(array, index)
        End Sub

        Public Function Contains(value As Object) As Boolean Implements IList.Contains
            Dim pNode As RowNode = CType(value, RowNode)
            Return _owner.Children.Contains(pNode)
        End Function

        Public Function IndexOf(value As Object) As Integer Implements IList.IndexOf
            Dim pNode As RowNode = CType(value, RowNode)
            Return _owner.Children.IndexOf(pNode)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _owner.Children.GetEnumerator()
        End Function

        Default Public Property Item(index As Integer) As Object Implements IList.Item
            Get
                Return _owner.Children(index)
            End Get

            Set(value As Object)
                ' The old row leaves and the new one takes its place, so the tree stays in step.
                RemoveAt(index)
                Insert(index, value)
            End Set
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return _owner.Children.Count
            End Get
        End Property

        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return CType(_owner.Children, ICollection).SyncRoot
            End Get
        End Property

        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Copies the added node's StationPlan to all of its descendants, recursing only into
        ''' children that have children of their own.
        ''' </summary>
        Private Sub AddNodeUpdateStationPlan(pNode As RowNode)
            For Each child As RowNode In pNode.RowNodes
                child.StationPlan = pNode.StationPlan
                If child.Count > 0 Then AddNodeUpdateStationPlan(child)
            Next
        End Sub

        ''' <summary>
        ''' Links the node to the sibling just before it in Children and points that sibling forward
        ''' to it; the first child gets no previous sibling.
        ''' </summary>
        Private Sub AddNodeUpdatePrevNode(node As RowNode)
            If node.RowIndex > 0 Then
                node.PrevNode = node.ParentNode.Children.Item(node.RowIndex - 1)
                node.PrevNode.NextNode = node
            Else
                node.PrevNode = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Links the node to the sibling just after it and points that sibling back to it; the last
        ''' child gets no next sibling.
        ''' </summary>
        Private Sub AddNodeUpdateNextNode(node As RowNode)
            If node.RowIndex < node.ParentNode.Children.Count - 1 Then
                node.NextNode = node.ParentNode.Children.Item(node.RowIndex + 1)
                node.NextNode.PrevNode = node
            Else
                node.NextNode = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Each ancestor gains the node plus its descendants, so a node with 2 descendants adds 3
        ''' to its parent, grandparent and every ancestor up to the root.
        ''' </summary>
        Private Sub AddNodeUpdateAllChildCount(node As RowNode)
            'AddNodeUpdateAllChildCount
            Dim pNode As RowNode = node.ParentNode
            Do Until pNode Is Nothing
                With pNode
                    .AllChildCount += node.AllChildCount + 1
                    pNode = .ParentNode
                End With
            Loop
        End Sub

        ''' <summary>
        ''' With include False, only the node's descendants are subtracted from its ancestors; Clear
        ''' uses this because the owner row itself stays.
        ''' </summary>
        Private Sub DelNodeUpdateAllChildCount(node As RowNode, Optional include As Boolean = True)
            'DelNodeUpdateAllChildCount
            Dim addNum As Integer
            If include Then
                addNum = node.AllChildCount + 1
            Else
                addNum = node.AllChildCount
            End If

            Dim pNode As RowNode = node.ParentNode
            Do Until pNode Is Nothing
                With pNode
                    .AllChildCount -= addNum
                    pNode = .ParentNode
                End With
            Loop
        End Sub

        ''' <summary>
        ''' Walks forward through the next siblings, giving each one its predecessor's RowIndex plus
        ''' 1.
        ''' </summary>
        Private Sub AddNodeUpdateRowIndex(node As RowNode)
            'RowIndex
            Do Until node.NextNode Is Nothing
                node.NextNode.RowIndex = node.RowIndex + 1
                node = node.NextNode
            Loop
        End Sub

        ''' <summary>
        ''' After a removal, the old next sibling takes the removed node's RowIndex and the siblings
        ''' after it follow in sequence.
        ''' </summary>
        Private Sub DelNodeUpdateRowIndex(node As RowNode)
            'RowIndex
            If node.NextNode Is Nothing Then Exit Sub
            node.NextNode.RowIndex = node.RowIndex
            node = node.NextNode
            Do Until node.NextNode Is Nothing
                node.NextNode.RowIndex = node.RowIndex + 1
                node = node.NextNode
            Loop
        End Sub

        ''' <summary>
        ''' A first child sits right after its parent in RowList. Any other child sits after its
        ''' previous sibling's whole subtree: a sibling at index 5 with 2 descendants puts the node
        ''' at 8.
        ''' </summary>
        Private Function GetRowListIndex(node As RowNode) As Integer
            If node.RowIndex = 0 Then
                Return node.ParentNode.RowListIndex + 1
            Else
                Return node.PrevNode.RowListIndex + node.PrevNode.AllChildCount + 1
            End If
        End Function

        Private Sub AddNodeUpdateRowList(pNode As RowNode, node As RowNode)
            node.RowList = pNode.RowList

            node.RowListIndex = GetRowListIndex(node)
            ' Recursing after the insert places each child right after its parent and earlier
            ' siblings, which keeps RowList in depth-first order.
            node.RowList.Insert(node.RowListIndex, node)

            For Each child As RowNode In node.RowNodes
                AddNodeUpdateRowList(node, child)
            Next
        End Sub

        ''' <summary>
        ''' Every removal happens at the same index because the list shifts down. With include True,
        ''' the node is removed and then its AllChildCount descendants; with include False, removal
        ''' starts just after the node.
        ''' </summary>
        Private Sub DelNodeUpdateRowList(node As RowNode, Optional include As Boolean = True)
            'RowList
            Dim index As Integer
            If include Then
                index = node.RowListIndex
                node.RowList.RemoveAt(index)
            Else
                index = node.RowListIndex + 1
            End If

            Dim gnum As Integer = node.AllChildCount
            Do While gnum > 0
                node.RowList.RemoveAt(index)
                gnum -= 1
            Loop
        End Sub

        Private Sub AddNodeUpdateRowListIndex(node As RowNode)
            ' Rows before the inserted subtree keep their positions, and the subtree's own indexes
            ' were set while inserting, so only the rows after it are renumbered.
            Dim index As Integer = node.RowListIndex + node.AllChildCount + 1 'child + all child count

            For i As Integer = index To node.RowList.Count - 1
                node.RowList.Item(i).RowListIndex = i
            Next
        End Sub

        ''' <summary>
        ''' Every row from the removed block's old start to the end of the list moved down, so each
        ''' RowListIndex is reset to its actual position.
        ''' </summary>
        Private Sub DelNodeUpdateRowListIndex(node As RowNode, Optional include As Boolean = True)
            Dim index As Integer = node.RowListIndex
            If include = False Then index += 1

            For i As Integer = index To node.RowList.Count - 1
                _owner.RowList.Item(i).RowListIndex = i
            Next
        End Sub
    End Class
End Namespace
