' Stand-in for the TList Pro tree-list ActiveX control (namespaces AxTListProLibCtl and
' TListProLibCtl) that Fire hosts as methPool, valPool and mepPool and StdPres as trNodes. It is
' not the maker's control: it is a small replacement written from those callers.
'
' Items form a tree numbered in display order: 0 .. ListCount - 1 in pre-order (a parent before its
' children). Node(ENodePosition.npRoot) = Node(-1) is the hidden root: the Parent of the top-level
' items, EnumIndex -1. An item's text is its value "__Tree". A node whose Sorted is not
' sosDisabled keeps its children sorted by text.
' SaveData writes UTF-8 text: "TList 1", then a line per item in display order: level (0 = top)
' TAB name TAB value TAB name TAB value ..., with \, TAB, CR, LF written \\, \t, \r, \n. Values
' come back as strings. LoadData replaces the whole tree, or raises an error and changes nothing.
' Shown: a line per item (not the children of collapsed items nor hidden items), a grid as rows of
' cells under its item. Mouse: the +/- box expands/collapses, the mark raises MarkClick, the rest
' of the line ItemClick, a cell GridCellClick and GridCellActivate; with AutoDragMode not 0 an item
' dragged onto another becomes its last child. Keys: F2 edits the current item, Right/+ and Left/-
' expand and collapse it.

Imports TListProLibCtl

Namespace TListProLibCtl

	''' <summary>Where Add puts the new item; both members mean "last child".</summary>
	Public Enum ENodeRelation
		nrChild = 0
		trAddChild = 0
	End Enum

	Public Enum ENodePosition
		npRoot = -1
	End Enum

	Public Enum ESortState
		sosDisabled = 0
	End Enum

	''' <summary>Without ffPartialCompare FindValue wants the whole value equal to the text.</summary>
	Public Enum EFindFlags
		ffPartialCompare = 1
	End Enum

	Public Enum EEditInfoStyle
		trInfoCheckbox = 1
	End Enum

	Public Enum EEditable
		trEditModeShow = 1
	End Enum

	Public Enum ERTFStyle
		rtfNone = 0
	End Enum

	''' <summary>Sorting settings of an item, a level or a grid. Sorting is by text: the Sorting ones are taken and not used.</summary>
	Public Class TListSortDef
		Friend mSorted As ESortState

		Public Overridable Property Sorted() As ESortState
			Get
				Return mSorted
			End Get
			Set(ByVal value As ESortState)
				mSorted = value
			End Set
		End Property

		Public WriteOnly Property SortingStyle(ByVal i As Integer) As Integer
			Set(ByVal value As Integer)
			End Set
		End Property

		Public WriteOnly Property SortingMethod(ByVal i As Integer) As Integer
			Set(ByVal value As Integer)
			End Set
		End Property

		Public WriteOnly Property SortingKey(ByVal i As Integer) As Object
			Set(ByVal value As Object)
			End Set
		End Property
	End Class

	''' <summary>
	''' A read-only list (Root, Children, ColDefs, RowDefs, LevelDefs). Item takes a 0-based index,
	''' or for ColDefs a column's ValueName; LevelDefs makes the levels it is asked for.
	''' </summary>
	Public Class TListItems(Of T)
		Implements System.Collections.IEnumerable
		Friend ReadOnly mList As List(Of T)
		Friend mName As Func(Of T, String)
		Friend mMake As Func(Of T)

		Friend Sub New(ByVal list As List(Of T))
			mList = list
		End Sub

		Public ReadOnly Property Count() As Integer
			Get
				Return mList.Count
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal key As Object) As T
			Get
				If TypeOf key Is String AndAlso mName IsNot Nothing Then
					For Each x As T In mList
						If String.Equals(mName(x), CStr(key), StringComparison.OrdinalIgnoreCase) Then Return x
					Next
					Throw New ArgumentException("No column has the value name " & CStr(key))
				End If
				Dim i As Integer = CInt(key)
				Do While mMake IsNot Nothing AndAlso i >= mList.Count
					mList.Add(mMake())
				Loop
				Return mList(i)
			End Get
		End Property

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return mList.GetEnumerator()
		End Function
	End Class

	''' <summary>One named value of an item or the value of a grid cell. A new one reads "".</summary>
	Public Class TListValue
		Friend ReadOnly mNode As ITListNode
		Friend mValue As Object = ""
		Public ReadOnly Property ValueName As String

		Friend Sub New(ByVal node As ITListNode, ByVal name As String)
			mNode = node
			ValueName = name
		End Sub

		Public Property Value() As Object
			Get
				Return mValue
			End Get
			Set(ByVal value As Object)
				mValue = value
				If mNode IsNot Nothing AndAlso ValueName = "__Tree" Then mNode.TextSet()
			End Set
		End Property

		Public Overrides Function ToString() As String
			Return Convert.ToString(mValue)
		End Function
	End Class

	''' <summary>The values of an item, in the order they were made. Names ignore case.</summary>
	Public Class TListValues
		Implements System.Collections.IEnumerable
		Friend ReadOnly mNode As ITListNode
		Friend ReadOnly mList As New List(Of TListValue)

		Friend Sub New(ByVal node As ITListNode)
			mNode = node
		End Sub

		''' <summary>The value of that name, made (empty) when first asked for.</summary>
		Default Public ReadOnly Property Item(ByVal name As String) As TListValue
			Get
				Dim v As TListValue = Find(name)
				If v Is Nothing Then
					v = New TListValue(mNode, name)
					mList.Add(v)
				End If
				Return v
			End Get
		End Property

		Public ReadOnly Property _Item(ByVal name As String) As TListValue
			Get
				Return Item(name)
			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get
				Return mList.Count
			End Get
		End Property

		Friend Function Find(ByVal name As String) As TListValue
			For Each v As TListValue In mList
				If String.Equals(v.ValueName, name, StringComparison.OrdinalIgnoreCase) Then Return v
			Next
			Return Nothing
		End Function

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return mList.GetEnumerator()
		End Function
	End Class

	''' <summary>An item of the tree (every item is a TListNode; the members live here).</summary>
	Public Class ITListNode
		Inherits TListSortDef
		Friend ReadOnly mOwner As AxTListProLibCtl.AxTList
		Friend mParent As TListNode
		Friend mKids As New List(Of TListNode)
		Public ReadOnly Property Values As TListValues
		Friend mIndex As Integer = -1
		Friend mExpanded, mSelected As Boolean
		Friend mVisible As Boolean = True
		Friend mMark As Integer
		Friend mFore As Integer = 0
		Friend mBack As Integer = &HFFFFFF
		Friend mGrid As TListGrid

		Public Property CheckboxValue As Object = 0
		Public Property Image As stdole.StdPicture
		Public Property SelectedImage As stdole.StdPicture
		''' <summary>Extra indentation of the item, in pixels.</summary>
		Public Property Indent As Integer
		Public Property Tag As Object
		Public Property FontBold As Boolean
		Public ReadOnly Property CellDef As TListCellDef = New TListCellDef()

		Friend Sub New(ByVal owner As AxTListProLibCtl.AxTList, ByVal text As Object)
			mOwner = owner
			Values = New TListValues(Me)
			Values.Item("__Tree").mValue = text
		End Sub

		Private ReadOnly Property Self() As TListNode
			Get
				Return DirectCast(Me, TListNode)
			End Get
		End Property

		Public ReadOnly Property EnumIndex() As Integer
			Get
				If Not mOwner.Holds(Self) Then Return -1
				mOwner.Flat()
				Return mIndex
			End Get
		End Property

		''' <summary>Setting moves the item, with its children, under the new parent as last child.</summary>
		Public Property Parent() As TListNode
			Get
				Return mParent
			End Get
			Set(ByVal value As TListNode)
				mOwner.Place(Self, value, Nothing, False)
			End Set
		End Property

		Public ReadOnly Property Children() As TListItems(Of TListNode)
			Get
				Return New TListItems(Of TListNode)(New List(Of TListNode)(mKids))
			End Get
		End Property

		Public ReadOnly Property ChildrenCount() As Integer
			Get
				Return mKids.Count
			End Get
		End Property

		Private Function Sibling(ByVal k As Integer) As TListNode
			If mParent Is Nothing Then Return If(k = 0, Self, Nothing)
			If k < 0 OrElse k >= mParent.mKids.Count Then Return Nothing
			Return mParent.mKids(k)
		End Function

		Public ReadOnly Property FirstSibling() As TListNode
			Get
				Return Sibling(0)
			End Get
		End Property

		Public ReadOnly Property LastSibling() As TListNode
			Get
				Return If(mParent Is Nothing, Self, Sibling(mParent.mKids.Count - 1))
			End Get
		End Property

		Public ReadOnly Property [Next]() As TListNode
			Get
				If mParent Is Nothing Then Return Nothing
				Return Sibling(mParent.mKids.IndexOf(Self) + 1)
			End Get
		End Property

		Public ReadOnly Property Prev() As TListNode
			Get
				If mParent Is Nothing Then Return Nothing
				Return Sibling(mParent.mKids.IndexOf(Self) - 1)
			End Get
		End Property

		Public ReadOnly Property _Text() As String
			Get
				Return Convert.ToString(Values.Item("__Tree").mValue)
			End Get
		End Property

		Public Property Expanded() As Boolean
			Get
				Return mExpanded
			End Get
			Set(ByVal value As Boolean)
				mExpanded = value
				mOwner.Repaint()
			End Set
		End Property

		Public Property Selected() As Boolean
			Get
				Return mSelected
			End Get
			Set(ByVal value As Boolean)
				mSelected = value
				mOwner.Repaint()
			End Set
		End Property

		Public Property Visible() As Boolean
			Get
				Return mVisible
			End Get
			Set(ByVal value As Boolean)
				mVisible = value
				mOwner.Repaint()
			End Set
		End Property

		Public ReadOnly Property Grid() As TListGrid
			Get
				If mGrid Is Nothing Then
					mGrid = New TListGrid(mOwner, Me)
					mOwner.Repaint()
				End If
				Return mGrid
			End Get
		End Property

		''' <summary>Adds text as the last child of this item (whatever the relation).</summary>
		Public Function Add(ByVal text As Object, ByVal relation As ENodeRelation) As TListNode
			Dim n As New TListNode(mOwner, text)
			mOwner.Place(n, Self, Nothing, True)
			Return n
		End Function

		Public Overrides Property Sorted() As ESortState
			Get
				Return mSorted
			End Get
			Set(ByVal value As ESortState)
				mSorted = value
				Resort()
				mOwner.Changed()
			End Set
		End Property

		Friend Sub Resort()
			If mSorted = ESortState.sosDisabled Then Return
			Dim s As New List(Of TListNode)
			For Each k As TListNode In mKids
				Dim p As Integer = s.Count
				Do While p > 0 AndAlso String.Compare(s(p - 1)._Text, k._Text, StringComparison.CurrentCultureIgnoreCase) > 0
					p -= 1
				Loop
				s.Insert(p, k)
			Next
			mKids = s
		End Sub

		Friend Sub TextSet()
			If mParent IsNot Nothing AndAlso mParent.mSorted <> ESortState.sosDisabled Then
				mParent.Resort()
				mOwner.Changed()
			Else
				mOwner.Repaint()
			End If
		End Sub

		Friend Function Level() As Integer
			Dim d As Integer = -1
			Dim a As ITListNode = Me
			Do While a.mParent IsNot Nothing
				d += 1
				a = a.mParent
			Loop
			Return d
		End Function

		Friend Function Clone() As TListNode
			Dim c As New TListNode(mOwner, "")
			For Each v As TListValue In Values.mList
				c.Values.Item(v.ValueName).mValue = v.mValue
			Next
			c.mExpanded = mExpanded
			For Each k As TListNode In mKids
				Dim kc As TListNode = k.Clone()
				kc.mParent = c
				c.mKids.Add(kc)
			Next
			Return c
		End Function
	End Class

	Public Class TListNode
		Inherits ITListNode

		Friend Sub New(ByVal owner As AxTListProLibCtl.AxTList, ByVal text As Object)
			MyBase.New(owner, text)
		End Sub
	End Class

	Public Class TListFont
		Public Property Name As String = ""
		''' <summary>Points; 0 keeps the control's size.</summary>
		Public Property Size As Single
		Public Property Italic As Boolean
		Public Property Underline As Boolean
		Public Property Strikethrough As Boolean
	End Class

	Public Class ITListCellDef
		Public ReadOnly Property Font As TListFont = New TListFont()
	End Class

	Public Class TListCellDef
		Inherits ITListCellDef
		Public Property Picture As stdole.StdPicture
		Public Property PictureSelected As stdole.StdPicture
		Public Property RTFStyle As ERTFStyle
		Public Property Activatable As Integer
		Public Property Alignment As Integer
		Public Property BackColor As Integer = &HFFFFFF
		Public Property BorderColor As Integer
		Public Property BorderStyle As Integer
		Public Property PictureAlignment As Integer
		Public Property TextAlignment As Integer
		Public Property Format As String = ""
	End Class

	Public Class TListLevelDef
		Inherits TListSortDef
	End Class

	Public Class TListCheckbox
		Public Property States As Integer
		Public Property Appearance As Integer
		Public Property Options As Integer
		Public Property GrayedPicture As stdole.StdPicture
		Public Property CheckedPicture As stdole.StdPicture
		Public Property UncheckedPicture As stdole.StdPicture
	End Class

	Public Class TListEditInfo
		Public Property Style As EEditInfoStyle
		Public Property Editable As EEditable
		Public ReadOnly Property Checkbox As TListCheckbox = New TListCheckbox()
	End Class

	''' <summary>
	''' Rows x columns of cells, each holding a value. It belongs to an item or to the control; the
	''' active cell is the one last clicked or activated.
	''' </summary>
	Public Class TListGrid
		Inherits TListSortDef
		Friend ReadOnly mOwner As AxTListProLibCtl.AxTList
		Friend ReadOnly mNode As ITListNode
		Friend ReadOnly mColList As New List(Of TListColDef)
		Friend ReadOnly mRowList As New List(Of TListRowDef)
		Friend ReadOnly mCells As New List(Of List(Of TListGridCell))
		Private mActive As TListGridCell

		Public Property RowTitlesWidth As Integer = 24
		Public Property ShowRowTitles As Boolean
		Public Property ShowColTitles As Boolean
		Public ReadOnly Property RowTitleCellDef As TListCellDef = New TListCellDef()

		Friend Sub New(ByVal owner As AxTListProLibCtl.AxTList, ByVal node As ITListNode)
			mOwner = owner
			mNode = node
		End Sub

		Public Property Rows() As Integer
			Get
				Return mRowList.Count
			End Get
			Set(ByVal value As Integer)
				Do While mRowList.Count < value
					AddRow("", -1)
				Loop
				Do While mRowList.Count > Math.Max(value, 0)
					mRowList.RemoveAt(mRowList.Count - 1)
					mCells.RemoveAt(mCells.Count - 1)
				Loop
				mOwner.Repaint()
			End Set
		End Property

		Public Property Cols() As Integer
			Get
				Return mColList.Count
			End Get
			Set(ByVal value As Integer)
				Do While mColList.Count < value
					mColList.Add(New TListColDef(Me))
					For Each r As List(Of TListGridCell) In mCells
						r.Add(New TListGridCell(Me))
					Next
				Loop
				Do While mColList.Count > Math.Max(value, 0)
					mColList.RemoveAt(mColList.Count - 1)
					For Each r As List(Of TListGridCell) In mCells
						r.RemoveAt(r.Count - 1)
					Next
				Loop
				mOwner.Repaint()
			End Set
		End Property

		''' <summary>Inserts a row at pos (out of range: at the end); text's TAB-separated parts fill its cells.</summary>
		Public Sub AddRow(ByVal text As Object, ByVal pos As Integer)
			If pos < 0 OrElse pos > mRowList.Count Then pos = mRowList.Count
			Dim parts() As String = Convert.ToString(text).Split(ControlChars.Tab)
			Dim r As New List(Of TListGridCell)
			For c As Integer = 0 To mColList.Count - 1
				r.Add(New TListGridCell(Me))
				If c < parts.Length Then r(c).Value.mValue = parts(c)
			Next
			mCells.Insert(pos, r)
			mRowList.Insert(pos, New TListRowDef(Me))
			mOwner.Repaint()
		End Sub

		Public ReadOnly Property Cells(ByVal row As Integer, ByVal col As Integer) As TListGridCell
			Get
				Return mCells(row)(col)
			End Get
		End Property

		Public Function HasCell(ByVal row As Integer, ByVal col As Integer) As Boolean
			Return row >= 0 AndAlso row < Rows AndAlso col >= 0 AndAlso col < Cols
		End Function

		Public Sub Activate(ByVal row As Integer, ByVal col As Integer)
			mActive = mCells(row)(col)
			mOwner.mActiveGrid = Me
			mOwner.Repaint()
		End Sub

		''' <summary>Nothing when no cell (or a cell since removed) was activated.</summary>
		Public ReadOnly Property ActiveCell() As TListGridCell
			Get
				If mActive IsNot Nothing AndAlso mActive.Row < 0 Then mActive = Nothing
				Return mActive
			End Get
		End Property

		Public ReadOnly Property ActiveRow() As Integer
			Get
				Return If(ActiveCell Is Nothing, -1, mActive.Row)
			End Get
		End Property

		''' <summary>The index of the item that owns this grid; -1 for the control's grid or a bad row.</summary>
		Public Function RowToItemIndex(ByVal row As Integer) As Integer
			If mNode Is Nothing OrElse row < 0 OrElse row >= Rows Then Return -1
			Return mNode.EnumIndex
		End Function

		Public Function FullRowString(ByVal row As Integer) As String
			Return String.Join(ControlChars.Tab, mCells(row).ConvertAll(Function(c) c.Value.ToString()))
		End Function

		Public ReadOnly Property ColDefs() As TListItems(Of TListColDef)
			Get
				Return New TListItems(Of TListColDef)(mColList) With {.mName = Function(d) d.ValueName}
			End Get
		End Property

		Public ReadOnly Property RowDefs() As TListItems(Of TListRowDef)
			Get
				Return New TListItems(Of TListRowDef)(mRowList)
			End Get
		End Property

		Friend Function LeftOf(ByVal col As Integer) As Integer
			Dim x As Integer = If(ShowRowTitles, RowTitlesWidth, 0)
			For c As Integer = 0 To col - 1
				If mColList(c).Visible Then x += mColList(c).Width
			Next
			Return x
		End Function
	End Class

	Public Class TListColDef
		Friend ReadOnly mGrid As TListGrid
		Public Property Width As Integer = 64
		''' <summary>The column's name (ColDefs.Item(name) finds it by this).</summary>
		Public Property ValueName As String = ""
		Public Property Visible As Boolean = True
		Public ReadOnly Property CellDef As TListCellDef = New TListCellDef()

		Friend Sub New(ByVal grid As TListGrid)
			mGrid = grid
		End Sub

		Public ReadOnly Property Selected() As Boolean
			Get
				Return mGrid.ActiveCell IsNot Nothing AndAlso mGrid.ActiveCell.Col = mGrid.mColList.IndexOf(Me)
			End Get
		End Property

		Public Sub MoveTo(ByVal pos As Integer)
			Dim i As Integer = mGrid.mColList.IndexOf(Me)
			pos = Math.Max(0, Math.Min(pos, mGrid.mColList.Count - 1))
			mGrid.mColList.RemoveAt(i)
			mGrid.mColList.Insert(pos, Me)
			For Each r As List(Of TListGridCell) In mGrid.mCells
				Dim c As TListGridCell = r(i)
				r.RemoveAt(i)
				r.Insert(pos, c)
			Next
			mGrid.mOwner.Repaint()
		End Sub
	End Class

	Public Class TListRowDef
		Public ReadOnly Property Grid As TListGrid
		Public ReadOnly Property CellDef As TListCellDef = New TListCellDef()

		Friend Sub New(ByVal grid As TListGrid)
			Me.Grid = grid
		End Sub

		Public ReadOnly Property Selected() As Boolean
			Get
				Return Grid.ActiveRow >= 0 AndAlso Grid.ActiveRow = Grid.mRowList.IndexOf(Me)
			End Get
		End Property
	End Class

	Public Class TListGridCell
		Public ReadOnly Property Grid As TListGrid
		Public ReadOnly Property Value As New TListValue(Nothing, "")
		Public Property CheckboxValue As Object = 0
		Public ReadOnly Property CellDef As TListCellDef = New TListCellDef()

		Friend Sub New(ByVal grid As TListGrid)
			Me.Grid = grid
		End Sub

		''' <summary>-1 once the cell is no longer in its grid.</summary>
		Public ReadOnly Property Row() As Integer
			Get
				Return Grid.mCells.FindIndex(Function(r) r.Contains(Me))
			End Get
		End Property

		Public ReadOnly Property Col() As Integer
			Get
				Dim r As Integer = Row
				Return If(r < 0, -1, Grid.mCells(r).IndexOf(Me))
			End Get
		End Property

		Public ReadOnly Property Selected() As Boolean
			Get
				Return Grid.ActiveCell Is Me
			End Get
		End Property

		''' <summary>Left, Top, Width, Height: the cell's place in pixels from the grid's top left.</summary>
		Public ReadOnly Property Left() As Integer
			Get
				Return Grid.LeftOf(Col)
			End Get
		End Property

		Public ReadOnly Property Top() As Integer
			Get
				Return Row * Height
			End Get
		End Property

		Public ReadOnly Property Width() As Integer
			Get
				Return Grid.mColList(Col).Width
			End Get
		End Property

		Public ReadOnly Property Height() As Integer
			Get
				Return Grid.mOwner.LineH()
			End Get
		End Property
	End Class

End Namespace

Namespace AxTListProLibCtl

	Public Class _DTList8Events_ItemClickEvent
		Public itemIndex As Integer
	End Class

	Public Class _DTList8Events_ItemDblClickEvent
		Public itemIndex As Integer
	End Class

	Public Class _DTList8Events_MarkClickEvent
		Public itemIndex As Integer
	End Class

	Public Class _DTList8Events_MarkDblClickEvent
		Public itemIndex As Integer
	End Class

	Public Class _DTList8Events_ExpandEvent
		Public itemIndex As Integer
	End Class

	Public Class _DTList8Events_CollapseEvent
		Public itemIndex As Integer
	End Class

	''' <summary>A handler sets cancel to non-zero to refuse the edit.</summary>
	Public Class _DTList8Events_RequestEditingEvent
		Public itemIndex As Integer
		Public cancel As Integer
	End Class

	Public Class _DTList8Events_EditingKeyPressEvent
		Public itemIndex As Integer
		Public keyAscii As Integer
	End Class

	''' <summary>The item's text becomes vConvertedText after the handlers ran.</summary>
	Public Class _DTList8Events_AfterEditingEvent
		Public itemIndex As Integer
		Public vEditedText As String
		Public vConvertedText As String
	End Class

	Public Class _DTList8Events_AutoDragRequestEvent
		Public sourceItem As Integer
	End Class

	Public Class _DTList8Events_DragDropExEvent
		Public x, y, lTargetItem As Integer
	End Class

	''' <summary>lSourceItem: the dragged item's index after the move.</summary>
	Public Class _DTList8Events_AutoDragCompleteEvent
		Public lSourceItem As Integer
	End Class

	Public Class _DTList8Events_GridCellClickEvent
		Public button As Integer
	End Class

	Public Class _DTList8Events_GridCellActivateEvent
		Public objGridCell As TListGridCell
	End Class

	''' <summary>button: 1 left, 2 right, 4 middle.</summary>
	Public Class _DTList8Events_MouseDownEvent
		Public button, x, y As Integer
	End Class

	''' <summary>shift: 1 Shift, 2 Ctrl, 4 Alt; button as in MouseDownEvent.</summary>
	Public Class _DTList8Events_MouseWheelEvent
		Public shift, x, y, button As Integer
	End Class

	Public Class AxTList
		Inherits AxStandIn

		Public Event ItemClick(ByVal sender As Object, ByVal e As _DTList8Events_ItemClickEvent)
		Public Event ItemDblClick(ByVal sender As Object, ByVal e As _DTList8Events_ItemDblClickEvent)
		Public Event DblClick(ByVal sender As Object, ByVal e As EventArgs)
		Public Event MarkClick(ByVal sender As Object, ByVal e As _DTList8Events_MarkClickEvent)
		Public Event MarkDblClick(ByVal sender As Object, ByVal e As _DTList8Events_MarkDblClickEvent)
		Public Event ExpandEvent(ByVal sender As Object, ByVal e As _DTList8Events_ExpandEvent)
		Public Event Collapse(ByVal sender As Object, ByVal e As _DTList8Events_CollapseEvent)
		Public Event RequestEditing(ByVal sender As Object, ByVal e As _DTList8Events_RequestEditingEvent)
		Public Event EditingKeyPress(ByVal sender As Object, ByVal e As _DTList8Events_EditingKeyPressEvent)
		Public Event AfterEditing(ByVal sender As Object, ByVal e As _DTList8Events_AfterEditingEvent)
		Public Event AutoDragRequest(ByVal sender As Object, ByVal e As _DTList8Events_AutoDragRequestEvent)
		Public Event DragDropEx(ByVal sender As Object, ByVal e As _DTList8Events_DragDropExEvent)
		Public Event AutoDragComplete(ByVal sender As Object, ByVal e As _DTList8Events_AutoDragCompleteEvent)
		Public Event GridCellClick(ByVal sender As Object, ByVal e As _DTList8Events_GridCellClickEvent)
		Public Event GridCellActivate(ByVal sender As Object, ByVal e As _DTList8Events_GridCellActivateEvent)
		Public Event MouseDownEvent(ByVal sender As Object, ByVal e As _DTList8Events_MouseDownEvent)
		Public Event MouseWheelEvent(ByVal sender As Object, ByVal e As _DTList8Events_MouseWheelEvent)

		Friend ReadOnly mRoot As TListNode
		Private ReadOnly mFlat As New List(Of TListNode)
		Private mFlatOk As Boolean = True
		Private mNew, mCurrent As TListNode
		Private mGrid As TListGrid
		Friend mActiveGrid As TListGrid
		Private ReadOnly mBufs As New Dictionary(Of Integer, TListNode)
		Private mBufNext As Integer = 1
		Private mRedraw As Boolean = True

		Private Class MarkSlot
			Public Picture As Image
			Public Hidden As Boolean
		End Class
		Private ReadOnly mMarks As New Dictionary(Of Integer, MarkSlot)

		Private Class DLine
			Public Node As TListNode
			Public Grid As TListGrid
			Public Row, Level As Integer
		End Class
		Private ReadOnly mLines As New List(Of DLine)
		Private mLinesOk As Boolean
		Private ReadOnly mBar As New VScrollBar()
		Private ReadOnly mEdit As New TextBox()
		Private mEditNode, mDragNode As TListNode
		Private mDragFrom As Point
		Private mDragging As Boolean

		''' <summary>0: items cannot be dragged; otherwise a dropped item becomes the target's last child.</summary>
		Public Property AutoDragMode As Integer
		''' <summary>True: adding an item expands its parent.</summary>
		Public Property ExpandNewItem As Boolean
		''' <summary>True: expanding an item by mouse or key also expands all below it.</summary>
		Public Property ExpandChildren As Boolean
		Public Property AutoExpand As Integer
		Public Property TreeLinesColor As Color = Color.Gray
		Public Property TreeLinesHighlightColor As Color = Color.White
		Public Property TreeLinesShadowColor As Color = Color.DarkGray
		Public Property TreeLinesStyle As Integer
		Public Property SelForeColor As Color = SystemColors.HighlightText
		Public Property SelBackColor As Color = SystemColors.Highlight
		Public Property MultiSelect As Boolean
		Public Property PathSeparator As String = "\"
		Public Property ShiftStep As Integer = 16
		Public Property ShowHiddenItems As Boolean
		Public Property Modifications As Integer
		Public Property TriggerEvents As Integer
		Public Property ViewStyle As Integer
		Public Property ViewStyleEx As Integer
		Public Property CurrentIndexMethod As Integer
		Public ReadOnly Property DefItemCellDef As TListCellDef = New TListCellDef()
		Public ReadOnly Property LevelDefs As TListItems(Of TListLevelDef) = New TListItems(Of TListLevelDef)(New List(Of TListLevelDef)) With {.mMake = Function() New TListLevelDef()}

		Public Sub New()
			mRoot = New TListNode(Me, "")
			SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Selectable, True)
			BackColor = SystemColors.Window
			mBar.Dock = DockStyle.Right
			AddHandler mBar.ValueChanged, Sub(s, a) Invalidate()
			mEdit.Visible = False
			AddHandler mEdit.KeyPress, AddressOf EditKey
			AddHandler mEdit.LostFocus, Sub(s, a) EndEdit(False)
			Controls.Add(mBar)
			Controls.Add(mEdit)
		End Sub

		' ---- the tree

		Friend Function Flat() As List(Of TListNode)
			If Not mFlatOk Then
				mFlat.Clear()
				For Each k As TListNode In mRoot.mKids
					FlatAdd(k)
				Next
				mFlatOk = True
			End If
			Return mFlat
		End Function

		Private Sub FlatAdd(ByVal n As TListNode)
			n.mIndex = mFlat.Count
			mFlat.Add(n)
			For Each k As TListNode In n.mKids
				FlatAdd(k)
			Next
		End Sub

		Friend Function Holds(ByVal n As TListNode) As Boolean
			Dim a As TListNode = n
			Do While a.mParent IsNot Nothing
				a = a.mParent
			Loop
			Return a Is mRoot AndAlso n IsNot mRoot
		End Function

		Private Shared Function Under(ByVal n As TListNode, ByVal top As TListNode) As Boolean
			Do While n IsNot Nothing
				If n Is top Then Return True
				n = n.mParent
			Loop
			Return False
		End Function

		''' <summary>Puts n (with its children) under parent, after the child after (Nothing: last).</summary>
		Friend Sub Place(ByVal n As TListNode, ByVal parent As TListNode, ByVal after As TListNode, ByVal isNew As Boolean)
			If parent Is Nothing Then parent = mRoot
			If Under(parent, n) Then Throw New ArgumentException("An item cannot go under itself")
			If after Is n Then Return
			If n.mParent IsNot Nothing Then n.mParent.mKids.Remove(n)
			n.mParent = parent
			If after Is Nothing Then
				parent.mKids.Add(n)
			Else
				parent.mKids.Insert(parent.mKids.IndexOf(after) + 1, n)
			End If
			parent.Resort()
			If isNew Then
				mNew = n
				If ExpandNewItem Then parent.mExpanded = True
			End If
			Changed()
		End Sub

		Friend Sub Changed()
			mFlatOk = False
			Repaint()
		End Sub

		Friend Sub Repaint()
			mLinesOk = False
			If mRedraw Then Invalidate()
		End Sub

		Private Shared Sub Every(ByVal n As TListNode, ByVal act As Action(Of TListNode))
			act(n)
			For Each k As TListNode In n.mKids
				Every(k, act)
			Next
		End Sub

		Public ReadOnly Property Node(ByVal index As Integer) As TListNode
			Get
				If index = ENodePosition.npRoot Then Return mRoot
				Return Flat()(index)
			End Get
		End Property

		Public ReadOnly Property ListCount() As Integer
			Get
				Return Flat().Count
			End Get
		End Property

		''' <summary>The index of the item added last (AddItem, Node.Add, Add(i) = buffer); -1 when none.</summary>
		Public ReadOnly Property NewIndex() As Integer
			Get
				Return If(mNew Is Nothing, -1, mNew.EnumIndex)
			End Get
		End Property

		Public Sub AddItem(ByVal text As Object)
			Place(New TListNode(Me, text), mRoot, Nothing, True)
		End Sub

		''' <summary>Removes the item with its children; the later indexes move down.</summary>
		Public Sub RemoveItem(ByVal index As Integer)
			Dim n As TListNode = Node(index)
			n.mParent.mKids.Remove(n)
			n.mParent = Nothing
			Changed()
		End Sub

		''' <summary>
		''' Moves item (with its children): relation nrChild makes it the last child of target, any
		''' other value puts it right after target among target's siblings. Returns its new index.
		''' </summary>
		Public Function MoveItem(ByVal item As Integer, ByVal target As Integer, ByVal relation As ENodeRelation) As Integer
			Dim n As TListNode = Node(item), t As TListNode = Node(target)
			If relation = ENodeRelation.nrChild Then
				Place(n, t, Nothing, False)
			Else
				Place(n, t.mParent, t, False)
			End If
			Return n.EnumIndex
		End Function

		Public Sub Clear()
			EndEdit(False)
			mRoot.mKids.Clear()
			mNew = Nothing
			mCurrent = Nothing
			Changed()
		End Sub

		Public ReadOnly Property Root() As TListItems(Of TListNode)
			Get
				Return mRoot.Children
			End Get
		End Property

		Public ReadOnly Property FullPath(ByVal index As Integer) As String
			Get
				Dim n As TListNode = Node(index)
				Dim s As String = n._Text
				Do While n.mParent IsNot mRoot
					n = n.mParent
					s = n._Text & PathSeparator & s
				Loop
				Return s
			End Get
		End Property

		''' <summary>The item's text, then TAB and its value for each column of the control's grid.</summary>
		Public ReadOnly Property FullItemString(ByVal index As Integer) As String
			Get
				Dim n As TListNode = Node(index)
				Dim s As String = n._Text
				If mGrid IsNot Nothing Then
					For Each c As TListColDef In mGrid.mColList
						Dim v As TListValue = n.Values.Find(c.ValueName)
						s &= ControlChars.Tab & If(v Is Nothing, "", v.ToString())
					Next
				End If
				Return s
			End Get
		End Property

		Public Function HasSubItems(ByVal index As Integer) As Boolean
			Return Node(index).mKids.Count > 0
		End Function

		Public Function ItemPrevSibling(ByVal index As Integer) As Integer
			Dim p As TListNode = Node(index).Prev
			Return If(p Is Nothing, -1, p.EnumIndex)
		End Function

		Public ReadOnly Property ItemValues(ByVal index As Integer) As TListValues
			Get
				Return Node(index).Values
			End Get
		End Property

		Public ReadOnly Property ItemValues(ByVal index As Integer, ByVal name As String) As TListValue
			Get
				Return Node(index).Values.Item(name)
			End Get
		End Property

		''' <summary>True when the item has a value of that name (asking for one makes it).</summary>
		Public Function ItemHasValue(ByVal index As Integer, ByVal name As String) As Boolean
			Return Node(index).Values.Find(name) IsNot Nothing
		End Function

		Public ReadOnly Property ItemTag(ByVal index As Integer) As Object
			Get
				Return Node(index).Tag
			End Get
		End Property

		''' <summary>Item text colour as an OLE colour (&amp;HBBGGRR); black by default.</summary>
		Public Property ItemForeColor(ByVal index As Integer) As Integer
			Get
				Return Node(index).mFore
			End Get
			Set(ByVal value As Integer)
				Node(index).mFore = value
				Repaint()
			End Set
		End Property

		Public Property ItemBackColor(ByVal index As Integer) As Integer
			Get
				Return Node(index).mBack
			End Get
			Set(ByVal value As Integer)
				Node(index).mBack = value
				Repaint()
			End Set
		End Property

		''' <summary>The item's mark slot; 0 = no mark.</summary>
		Public Property ItemMark(ByVal index As Integer) As Integer
			Get
				Return Node(index).mMark
			End Get
			Set(ByVal value As Integer)
				Node(index).mMark = value
				Repaint()
			End Set
		End Property

		Private Function Slot(ByVal i As Integer) As MarkSlot
			If Not mMarks.ContainsKey(i) Then mMarks(i) = New MarkSlot()
			Return mMarks(i)
		End Function

		''' <summary>The picture shown for items with that mark (a filled square when none).</summary>
		Public Property MarkPicture(ByVal i As Integer) As Image
			Get
				Return Slot(i).Picture
			End Get
			Set(ByVal value As Image)
				Slot(i).Picture = value
				Repaint()
			End Set
		End Property

		Public WriteOnly Property MarkTag(ByVal i As Integer) As Object
			Set(ByVal value As Object)
			End Set
		End Property

		''' <summary>True: items with that mark are never shown.</summary>
		Public Property MarkedItemsAlwaysHidden(ByVal i As Integer) As Boolean
			Get
				Return Slot(i).Hidden
			End Get
			Set(ByVal value As Boolean)
				Slot(i).Hidden = value
				Repaint()
			End Set
		End Property

		Public WriteOnly Property ItemPMPicType(ByVal index As Integer) As Integer
			Set(ByVal value As Integer)
			End Set
		End Property

		''' <summary>Expands (True) or collapses the item and every item below it.</summary>
		Public WriteOnly Property ExpandEx(ByVal index As Integer) As Boolean
			Set(ByVal value As Boolean)
				Every(Node(index), Sub(n) n.mExpanded = value)
				Repaint()
			End Set
		End Property

		''' <summary>Selects (True) or unselects the item and every item below it.</summary>
		Public WriteOnly Property SelectEx(ByVal index As Integer) As Boolean
			Set(ByVal value As Boolean)
				Every(Node(index), Sub(n) n.mSelected = value)
				Repaint()
			End Set
		End Property

		Public ReadOnly Property SelItemCount() As Integer
			Get
				Return Flat().FindAll(Function(n) n.mSelected).Count
			End Get
		End Property

		''' <summary>The index of the n-th (from 0) selected item, -1 when there are fewer.</summary>
		Public ReadOnly Property SelItemIndex(ByVal n As Integer) As Integer
			Get
				Dim s As List(Of TListNode) = Flat().FindAll(Function(x) x.mSelected)
				Return If(n < 0 OrElse n >= s.Count, -1, s(n).mIndex)
			End Get
		End Property

		''' <summary>The current item (-1 none); setting it also makes it the only selected item.</summary>
		Public Property ListIndex() As Integer
			Get
				Return If(mCurrent Is Nothing, -1, mCurrent.EnumIndex)
			End Get
			Set(ByVal value As Integer)
				mCurrent = If(value < 0, Nothing, Node(value))
				SelectOnly(mCurrent)
			End Set
		End Property

		Private Sub SelectOnly(ByVal n As TListNode)
			For Each x As TListNode In Flat()
				x.mSelected = x Is n
			Next
			Repaint()
		End Sub

		''' <summary>The item shown on the top line (-1 when that line is the control's grid or none).</summary>
		Public Property TopIndex() As Integer
			Get
				Dim ls As List(Of DLine) = Lines()
				If mBar.Value >= ls.Count OrElse ls(mBar.Value).Node Is Nothing Then Return -1
				Return ls(mBar.Value).Node.EnumIndex
			End Get
			Set(ByVal value As Integer)
				Dim n As TListNode = Node(value)
				Dim i As Integer = Lines().FindIndex(Function(l) l.Node Is n)
				If i >= 0 Then ScrollTo(i)
			End Set
		End Property

		Public Property HasGrid() As Boolean
			Get
				Return mGrid IsNot Nothing
			End Get
			Set(ByVal value As Boolean)
				If Not value Then
					mGrid = Nothing
				ElseIf mGrid Is Nothing Then
					mGrid = New TListGrid(Me, Nothing)
				End If
				Repaint()
			End Set
		End Property

		Public ReadOnly Property Grid() As TListGrid
			Get
				HasGrid = True
				Return mGrid
			End Get
		End Property

		Public Property ItemHasGrid(ByVal index As Integer) As Boolean
			Get
				Return Node(index).mGrid IsNot Nothing
			End Get
			Set(ByVal value As Boolean)
				Dim n As TListNode = Node(index)
				If Not value Then
					n.mGrid = Nothing
				ElseIf n.mGrid Is Nothing Then
					n.mGrid = New TListGrid(Me, n)
				End If
				Repaint()
			End Set
		End Property

		''' <summary>The grid whose cell was last activated (Nothing before that).</summary>
		Public ReadOnly Property ActiveGrid() As TListGrid
			Get
				Return mActiveGrid
			End Get
		End Property

		''' <summary>Non-zero starts editing the item in place (as F2 does), 0 cancels an edit.</summary>
		Public WriteOnly Property ItemEditText(ByVal index As Integer) As Integer
			Set(ByVal value As Integer)
				If value <> 0 Then BeginEdit(Node(index)) Else EndEdit(False)
			End Set
		End Property

		''' <summary>
		''' The index of the first item in first..last (last below 0 or past the end: to the end)
		''' whose value valueName equals text, or begins with it under ffPartialCompare, ignoring
		''' case; -1 when none. An item without that value counts as "".
		''' </summary>
		Public Function FindValue(ByVal text As String, ByVal flags As EFindFlags, ByVal first As Integer, ByVal last As Integer, ByVal valueName As String) As Integer
			Dim f As List(Of TListNode) = Flat()
			If text Is Nothing Then text = ""
			If last < 0 OrElse last > f.Count - 1 Then last = f.Count - 1
			For i As Integer = Math.Max(first, 0) To last
				Dim v As TListValue = f(i).Values.Find(valueName)
				Dim s As String = If(v Is Nothing, "", v.ToString())
				If (flags And EFindFlags.ffPartialCompare) <> 0 Then
					If s.StartsWith(text, StringComparison.OrdinalIgnoreCase) Then Return i
				ElseIf String.Equals(s, text, StringComparison.OrdinalIgnoreCase) Then
					Return i
				End If
			Next
			Return -1
		End Function

		' ---- files and copy buffers

		Public Sub SaveData(ByVal path As String)
			Dim sb As New System.Text.StringBuilder("TList 1" & vbCrLf)
			For Each n As TListNode In Flat()
				sb.Append(n.Level())
				For Each v As TListValue In n.Values.mList
					sb.Append(ControlChars.Tab & Esc(v.ValueName) & ControlChars.Tab & Esc(v.ToString()))
				Next
				sb.Append(vbCrLf)
			Next
			System.IO.File.WriteAllText(path, sb.ToString(), System.Text.Encoding.UTF8)
		End Sub

		Public Sub LoadData(ByVal path As String)
			Dim rows() As String = System.IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
			If rows.Length = 0 OrElse rows(0) <> "TList 1" Then Throw New System.IO.InvalidDataException(path & " is not a tree-list file")
			Dim top As New TListNode(Me, "")
			Dim chain As New List(Of TListNode) From {top}
			For i As Integer = 1 To rows.Length - 1
				If rows(i) = "" Then Continue For
				Dim f() As String = rows(i).Split(ControlChars.Tab)
				Dim lvl As Integer = CInt(f(0))
				If lvl < 0 OrElse lvl >= chain.Count Then Throw New System.IO.InvalidDataException(path & ": bad level on line " & (i + 1))
				Dim n As New TListNode(Me, "")
				For k As Integer = 1 To f.Length - 2 Step 2
					n.Values.Item(Unesc(f(k))).mValue = Unesc(f(k + 1))
				Next
				n.mParent = chain(lvl)
				chain(lvl).mKids.Add(n)
				chain.RemoveRange(lvl + 1, chain.Count - lvl - 1)
				chain.Add(n)
			Next
			EndEdit(False)
			mRoot.mKids = top.mKids
			For Each k As TListNode In mRoot.mKids
				k.mParent = mRoot
			Next
			mNew = Nothing
			mCurrent = Nothing
			Changed()
		End Sub

		Private Shared Function Esc(ByVal s As String) As String
			Return s.Replace("\", "\\").Replace(ControlChars.Tab, "\t").Replace(ControlChars.Cr, "\r").Replace(ControlChars.Lf, "\n")
		End Function

		Private Shared Function Unesc(ByVal s As String) As String
			Dim sb As New System.Text.StringBuilder()
			Dim i As Integer = 0
			Do While i < s.Length
				Dim c As Char = s(i)
				If c = "\"c AndAlso i + 1 < s.Length Then
					i += 1
					Select Case s(i)
						Case "t"c : c = ControlChars.Tab
						Case "r"c : c = ControlChars.Cr
						Case "n"c : c = ControlChars.Lf
						Case Else : c = s(i)
					End Select
				End If
				sb.Append(c)
				i += 1
			Loop
			Return sb.ToString()
		End Function

		Public Function CopyItem(ByVal index As Integer) As Integer
			Dim h As Integer = mBufNext
			mBufNext += 1
			mBufs(h) = Node(index).Clone()
			Return h
		End Function

		''' <summary>Add(i) = handle pastes a copy of the buffer as the last child of item i.</summary>
		Public WriteOnly Property Add(ByVal index As Integer) As Integer
			Set(ByVal value As Integer)
				Place(mBufs(value).Clone(), Node(index), Nothing, True)
			End Set
		End Property

		Public Sub FreeBuffer(ByVal handle As Integer)
			mBufs.Remove(handle)
		End Sub

		' ---- display

		''' <summary>False: changes do not repaint until Redraw is True again or RefreshItems.</summary>
		Public WriteOnly Property Redraw() As Boolean
			Set(ByVal value As Boolean)
				mRedraw = value
				If value Then Repaint()
			End Set
		End Property

		''' <summary>
		''' In this stub, first and last are ignored: every call marks the whole line list for
		''' rebuilding and repaints the full control, whereas the TList Pro control refreshes the
		''' given range of items.
		''' </summary>
		Public Sub RefreshItems(Optional ByVal first As Integer = 0, Optional ByVal last As Integer = -1)
			mLinesOk = False
			Invalidate()
		End Sub

		Public Overrides Sub Refresh()
			mLinesOk = False
			MyBase.Refresh()
		End Sub

		Friend Function LineH() As Integer
			Return Font.Height + 2
		End Function

		Private Function Lines() As List(Of DLine)
			If mLinesOk Then Return mLines
			mLines.Clear()
			If mGrid IsNot Nothing Then GridLines(Nothing, mGrid, 0)
			For Each k As TListNode In mRoot.mKids
				NodeLines(k, 0)
			Next
			mLinesOk = True
			mBar.LargeChange = Math.Max(1, ClientSize.Height \ LineH())
			mBar.Maximum = Math.Max(0, mLines.Count - 1)
			Return mLines
		End Function

		Private Sub NodeLines(ByVal n As TListNode, ByVal level As Integer)
			If Not n.mVisible AndAlso Not ShowHiddenItems Then Return
			If n.mMark <> 0 AndAlso Slot(n.mMark).Hidden Then Return
			mLines.Add(New DLine With {.Node = n, .Row = -1, .Level = level})
			If n.mGrid IsNot Nothing Then GridLines(n, n.mGrid, level + 1)
			If n.mExpanded Then
				For Each k As TListNode In n.mKids
					NodeLines(k, level + 1)
				Next
			End If
		End Sub

		Private Sub GridLines(ByVal n As TListNode, ByVal g As TListGrid, ByVal level As Integer)
			For r As Integer = 0 To g.Rows - 1
				mLines.Add(New DLine With {.Node = n, .Grid = g, .Row = r, .Level = level})
			Next
		End Sub

		Private Sub ScrollTo(ByVal top As Integer)
			Lines()
			mBar.Value = Math.Max(0, Math.Min(top, mBar.Maximum - mBar.LargeChange + 1))
		End Sub

		Private Sub ItemParts(ByVal ln As DLine, ByRef box As Integer, ByRef mark As Integer, ByRef text As Integer)
			box = 2 + ln.Level * ShiftStep + ln.Node.Indent
			mark = box + 12
			text = mark + If(ln.Node.mMark <> 0, 14, 0)
		End Sub

		Private Function LineAt(ByVal y As Integer) As DLine
			Dim i As Integer = mBar.Value + y \ LineH()
			If y < 0 OrElse i >= Lines().Count Then Return Nothing
			Return mLines(i)
		End Function

		Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
			MyBase.OnSizeChanged(e)
			Repaint()
		End Sub

		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			MyBase.OnPaint(e)
			Dim ls As List(Of DLine) = Lines()
			Dim h As Integer = LineH()
			For i As Integer = mBar.Value To ls.Count - 1
				Dim y As Integer = (i - mBar.Value) * h
				If y > ClientSize.Height Then Exit For
				If ls(i).Grid Is Nothing Then PaintItem(e.Graphics, ls(i), y, h) Else PaintRow(e.Graphics, ls(i), y, h)
			Next
		End Sub

		Private Sub PaintItem(ByVal g As Graphics, ByVal ln As DLine, ByVal y As Integer, ByVal h As Integer)
			Dim n As TListNode = ln.Node
			Dim box, mark, tx As Integer
			ItemParts(ln, box, mark, tx)
			If n.mKids.Count > 0 Then
				Dim r As New Rectangle(box, y + (h - 9) \ 2, 8, 8)
				Using p As New Pen(TreeLinesColor)
					g.DrawRectangle(p, r)
					g.DrawLine(p, r.Left + 2, r.Top + 4, r.Right - 2, r.Top + 4)
					If Not n.mExpanded Then g.DrawLine(p, r.Left + 4, r.Top + 2, r.Left + 4, r.Bottom - 2)
				End Using
			End If
			If n.mMark <> 0 Then
				Dim r As New Rectangle(mark, y + (h - 12) \ 2, 12, 12)
				If Slot(n.mMark).Picture Is Nothing Then g.FillRectangle(Brushes.SteelBlue, r) Else g.DrawImage(Slot(n.mMark).Picture, r)
			End If
			Dim fore As Color = ColorTranslator.FromOle(n.mFore), back As Color = ColorTranslator.FromOle(n.mBack)
			If n.mSelected Then fore = SelForeColor : back = SelBackColor
			Dim f As System.Drawing.Font = ItemFont(n)
			Dim w As Integer = CInt(g.MeasureString(n._Text, f).Width) + 2
			Using b As New SolidBrush(back)
				g.FillRectangle(b, tx, y, w, h)
			End Using
			Using b As New SolidBrush(fore)
				g.DrawString(n._Text, f, b, tx + 1, y + 1)
			End Using
			If f IsNot Font Then f.Dispose()
		End Sub

		Private Function ItemFont(ByVal n As TListNode) As System.Drawing.Font
			Dim d As TListFont = n.CellDef.Font
			Dim st As FontStyle = If(n.FontBold, FontStyle.Bold, FontStyle.Regular)
			If d.Italic Then st = st Or FontStyle.Italic
			If d.Underline Then st = st Or FontStyle.Underline
			If d.Strikethrough Then st = st Or FontStyle.Strikeout
			If st = FontStyle.Regular AndAlso d.Name = "" AndAlso d.Size <= 0 Then Return Font
			Return New System.Drawing.Font(If(d.Name = "", Font.FontFamily.Name, d.Name), If(d.Size > 0, d.Size, Font.Size), st)
		End Function

		Private Sub PaintRow(ByVal g As Graphics, ByVal ln As DLine, ByVal y As Integer, ByVal h As Integer)
			Dim gr As TListGrid = ln.Grid
			Dim x0 As Integer = 2 + ln.Level * ShiftStep
			If gr.ShowRowTitles Then g.DrawString(CStr(ln.Row + 1), Font, SystemBrushes.GrayText, x0, y + 1)
			For c As Integer = 0 To gr.Cols - 1
				If gr.mColList(c).Visible Then
					Dim cell As TListGridCell = gr.mCells(ln.Row)(c)
					Dim r As New Rectangle(x0 + gr.LeftOf(c), y, gr.mColList(c).Width, h)
					Dim fb As Brush = SystemBrushes.WindowText
					If cell Is gr.ActiveCell Then
						g.FillRectangle(SystemBrushes.Highlight, r)
						fb = SystemBrushes.HighlightText
					End If
					g.DrawRectangle(Pens.LightGray, r)
					g.DrawString(cell.Value.ToString(), Font, fb, New RectangleF(r.X + 1, r.Y + 1, r.Width - 2, r.Height - 1))
				End If
			Next
		End Sub

		' ---- user actions and their events

		Private Sub UserExpand(ByVal n As TListNode, ByVal open As Boolean)
			If n.mExpanded = open Then Return
			n.mExpanded = open
			If open AndAlso ExpandChildren Then Every(n, Sub(x) x.mExpanded = True)
			Repaint()
			If open Then
				RaiseEvent ExpandEvent(Me, New _DTList8Events_ExpandEvent With {.itemIndex = n.EnumIndex})
			Else
				RaiseEvent Collapse(Me, New _DTList8Events_CollapseEvent With {.itemIndex = n.EnumIndex})
			End If
		End Sub

		Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
			MyBase.OnMouseDown(e)
			Focus()
			RaiseEvent MouseDownEvent(Me, New _DTList8Events_MouseDownEvent With {.button = AxLEADLib.ButtonOf(e), .x = e.X, .y = e.Y})
			Dim ln As DLine = LineAt(e.Y)
			If ln Is Nothing Then Return
			If ln.Grid IsNot Nothing Then
				Dim x As Integer = e.X - 2 - ln.Level * ShiftStep
				For c As Integer = 0 To ln.Grid.Cols - 1
					Dim l As Integer = ln.Grid.LeftOf(c)
					If ln.Grid.mColList(c).Visible AndAlso x >= l AndAlso x < l + ln.Grid.mColList(c).Width Then
						ln.Grid.Activate(ln.Row, c)
						RaiseEvent GridCellClick(Me, New _DTList8Events_GridCellClickEvent With {.button = AxLEADLib.ButtonOf(e)})
						RaiseEvent GridCellActivate(Me, New _DTList8Events_GridCellActivateEvent With {.objGridCell = ln.Grid.ActiveCell})
						Exit For
					End If
				Next
				Return
			End If
			Dim n As TListNode = ln.Node
			Dim box, mark, tx As Integer
			ItemParts(ln, box, mark, tx)
			If e.X >= box AndAlso e.X < mark AndAlso n.mKids.Count > 0 Then
				UserExpand(n, Not n.mExpanded)
			ElseIf e.X >= mark AndAlso e.X < tx Then
				RaiseEvent MarkClick(Me, New _DTList8Events_MarkClickEvent With {.itemIndex = n.EnumIndex})
			Else
				mCurrent = n
				If MultiSelect AndAlso (ModifierKeys And Keys.Control) <> 0 Then
					n.mSelected = Not n.mSelected
					Repaint()
				Else
					SelectOnly(n)
				End If
				If AutoDragMode <> 0 AndAlso e.Button = MouseButtons.Left Then
					mDragNode = n
					mDragFrom = e.Location
				End If
				RaiseEvent ItemClick(Me, New _DTList8Events_ItemClickEvent With {.itemIndex = n.EnumIndex})
			End If
		End Sub

		Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
			MyBase.OnMouseMove(e)
			If mDragNode Is Nothing OrElse mDragging OrElse e.Button <> MouseButtons.Left Then Return
			If Math.Abs(e.X - mDragFrom.X) + Math.Abs(e.Y - mDragFrom.Y) < 5 Then Return
			mDragging = True
			Cursor = Cursors.Hand
			RaiseEvent AutoDragRequest(Me, New _DTList8Events_AutoDragRequestEvent With {.sourceItem = mDragNode.EnumIndex})
		End Sub

		Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
			MyBase.OnMouseUp(e)
			Dim src As TListNode = mDragNode
			Dim ln As DLine = If(mDragging, LineAt(e.Y), Nothing)
			mDragNode = Nothing
			mDragging = False
			Cursor = Cursors.Default
			If ln Is Nothing OrElse ln.Grid IsNot Nothing OrElse Under(ln.Node, src) Then Return
			RaiseEvent DragDropEx(Me, New _DTList8Events_DragDropExEvent With {.x = e.X, .y = e.Y, .lTargetItem = ln.Node.EnumIndex})
			If Not Holds(src) OrElse Not Holds(ln.Node) OrElse Under(ln.Node, src) Then Return
			Place(src, ln.Node, Nothing, False)
			RaiseEvent AutoDragComplete(Me, New _DTList8Events_AutoDragCompleteEvent With {.lSourceItem = src.EnumIndex})
		End Sub

		Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
			MyBase.OnMouseDoubleClick(e)
			Dim ln As DLine = LineAt(e.Y)
			If ln IsNot Nothing AndAlso ln.Grid Is Nothing Then
				Dim box, mark, tx As Integer
				ItemParts(ln, box, mark, tx)
				If e.X >= mark AndAlso e.X < tx Then
					RaiseEvent MarkDblClick(Me, New _DTList8Events_MarkDblClickEvent With {.itemIndex = ln.Node.EnumIndex})
				ElseIf e.X < box OrElse e.X >= mark Then
					RaiseEvent ItemDblClick(Me, New _DTList8Events_ItemDblClickEvent With {.itemIndex = ln.Node.EnumIndex})
				End If
			End If
			RaiseEvent DblClick(Me, EventArgs.Empty)
		End Sub

		Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
			MyBase.OnMouseWheel(e)
			ScrollTo(mBar.Value - e.Delta \ 40)
			RaiseEvent MouseWheelEvent(Me, New _DTList8Events_MouseWheelEvent With {.shift = AxLEADLib.ShiftNow(), .x = e.X, .y = e.Y, .button = AxLEADLib.ButtonOf(e)})
		End Sub

		Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
			Select Case keyData And Keys.KeyCode
				Case Keys.Left, Keys.Right
					Return True
			End Select
			Return MyBase.IsInputKey(keyData)
		End Function

		Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
			MyBase.OnKeyDown(e)
			Dim n As TListNode = mCurrent
			If n Is Nothing OrElse Not Holds(n) Then Return
			Select Case e.KeyCode
				Case Keys.F2
					BeginEdit(n)
				Case Keys.Add, Keys.Right
					If n.mKids.Count > 0 Then UserExpand(n, True)
				Case Keys.Subtract, Keys.Left
					UserExpand(n, False)
			End Select
		End Sub

		''' <summary>Asks RequestEditing, then edits the item's text in a TextBox over it.</summary>
		Private Sub BeginEdit(ByVal n As TListNode)
			EndEdit(False)
			Dim ev As New _DTList8Events_RequestEditingEvent With {.itemIndex = n.EnumIndex}
			RaiseEvent RequestEditing(Me, ev)
			If ev.cancel <> 0 Then Return
			Dim i As Integer = Lines().FindIndex(Function(l) l.Node Is n AndAlso l.Grid Is Nothing)
			If i < 0 Then Return
			If i < mBar.Value OrElse i >= mBar.Value + mBar.LargeChange Then ScrollTo(i)
			Dim box, mark, tx As Integer
			ItemParts(mLines(i), box, mark, tx)
			mEditNode = n
			mEdit.SetBounds(tx, (i - mBar.Value) * LineH(), Math.Max(60, mBar.Left - tx), LineH())
			mEdit.Text = n._Text
			mEdit.Visible = True
			mEdit.Focus()
			mEdit.SelectAll()
		End Sub

		Private Sub EditKey(ByVal sender As Object, ByVal e As KeyPressEventArgs)
			If mEditNode Is Nothing Then Return
			RaiseEvent EditingKeyPress(Me, New _DTList8Events_EditingKeyPressEvent With {.itemIndex = mEditNode.EnumIndex, .keyAscii = AscW(e.KeyChar)})
			If e.KeyChar = ControlChars.Cr OrElse e.KeyChar = ChrW(27) Then
				e.Handled = True
				EndEdit(e.KeyChar = ControlChars.Cr)
			End If
		End Sub

		''' <summary>Ends an edit; keep: raises AfterEditing and sets the text to vConvertedText.</summary>
		Private Sub EndEdit(ByVal keep As Boolean)
			Dim n As TListNode = mEditNode
			If n Is Nothing Then Return
			mEditNode = Nothing
			If mEdit.Focused Then Focus()
			mEdit.Visible = False
			If Not keep OrElse Not Holds(n) Then Return
			Dim ev As New _DTList8Events_AfterEditingEvent With {.itemIndex = n.EnumIndex, .vEditedText = mEdit.Text, .vConvertedText = mEdit.Text}
			RaiseEvent AfterEditing(Me, ev)
			n.Values.Item("__Tree").Value = ev.vConvertedText
		End Sub
	End Class

End Namespace
