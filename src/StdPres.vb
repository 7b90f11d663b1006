' Wraps a TList tree/grid control on a form and drives it through string commands. Hub takes a
' mode and a verb. "Get" pushes a property value, "Set" pops values and assigns them, and any
' other mode runs an action verb. Arguments come from PopLong, PopObject, PopLogic and PopColor,
' and results go back through PushObject and PushLogical. The control's event handlers store their
' details in fields such as trNode, KeyX and DragSitem, then call PresEvents, so the receiver can
' read those details back with Get verbs like "Current", "Key" and "Drags". Cursor fields such as
' Grider, coler and Celler must be chosen by an action verb before any verb that uses them.
Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.Compatibility
Public Class StdPres

  '====Robot from the DL do not modify
  Public MepId As Integer
  Public MepStr As String
  '====

  Public EvBypass As Boolean
  ''' <summary>
  ''' Never read or written by any code in this class.
  ''' </summary>
  Dim keytext As String

  '====TList Common Variables
  Dim curnode As TListProLibCtl.TListNode
  '-- Relationship between Nodes
  Dim reltype, relatkey, nodekey As Long
  Dim relates, nodetext As String
  ''' <summary>
  ''' Holds a popped Boolean in Set "Expanded", "ExpandX" and "VisibleF" before it is applied.
  ''' </summary>
  Dim logic1 As Boolean
  ''' <summary>
  ''' Scratch values that Hub branches fill from popped arguments, e.g. left, top, width and height
  ''' in "DimWin".
  ''' </summary>
  Dim long1, long2, long3, long4 As Long
  ''' <summary>
  ''' Holds the popped key text in "FindKey".
  ''' </summary>
  Dim objecter As String
  '-- Local Object Definitions
  Public Lever As TListProLibCtl.TListLevelDef
  Public Grider As TListProLibCtl.TListGrid
  Public Defer As TListProLibCtl.TListCellDef
  Public coler As TListProLibCtl.TListColDef
  Public Editor As TListProLibCtl.TListEditInfo
  ''' <summary>
  ''' Rowev is copied into rower by Hub "RowEv".
  ''' </summary>
  Public rower, Rowev As TListProLibCtl.TListRowDef
  ''' <summary>
  ''' Cellev holds the cell from the last GridCellActivate event, and Hub "CellEv" copies it into
  ''' Celler.
  ''' </summary>
  Public Celler, Cellev As TListProLibCtl.TListGridCell
  Public Checker As TListProLibCtl.TListCheckbox
  '====local file vars for tree events
  Dim PresFile As Long
  ''' <summary>
  ''' Drag details from the AutoDrag and DragDropEx handlers. Get "Drags" pushes all four in one go.
  ''' </summary>
  Dim DragSource As String
  Dim DragSitem, DragTitem, DragOps As Long
  '====Key information
  Dim PreKey As String
  ''' <summary>
  ''' Nesting depth of "Off" calls. For example, Off, Off, On leaves 1 and events stay bypassed; the
  ''' second On brings it to 0 and events resume.
  ''' </summary>
  Dim TreeCounter As Long
  ''' <summary>
  ''' True while Hub runs, so ExpandEvent ignores expansions that Hub's own Set "Expanded" or
  ''' "ExpandX" triggers.
  ''' </summary>
  Dim LocalValve As Boolean
  ''' <summary>
  ''' Item index from the latest event that carried one. Get "Current" returns it.
  ''' </summary>
  Dim trNode As Long
  ''' <summary>
  ''' Buffer from "CopyItem". "LoadItem" inserts it and then frees it, so each copy can be loaded
  ''' only once and must come after a CopyItem.
  ''' </summary>
  Dim TreeBuf As Long
  ''' <summary>
  ''' Values from keyboard and mouse events. KeyPresser and KeyMouser are zeroed when Get "Key" or
  ''' "Button" reads them, so each is reported once. KeyX, KeyY and KeyShift persist until the next
  ''' event overwrites them.
  ''' </summary>
  Dim KeyPresser, KeyMouser, KeyShift, KeyX, KeyY, KeyDirect As Long
  '====
  Dim ConverText, EditText As String

  ''' <summary>
  ''' Every control event goes through this method. While EvBypass is set, the event is dropped, not
  ''' queued.
  ''' </summary>
  Private Sub PresEvents(ByVal mepfrm As Long, ByVal evmepname As String, ByVal evmepverb As String)
    If EvBypass = False Then
      MepEvents(mepfrm, evmepname, evmepverb)
    End If
  End Sub

  ''' <summary>
  ''' If the late-bound lookup of the "Key" value throws, the assignment is skipped and the empty
  ''' string is pushed.
  ''' </summary>
  Private Sub PushObjKey(ByVal treend As Object)
    Dim textkey As String = ""
    On Error Resume Next
    textkey = treend.Values("Key")
    On Error GoTo 0
    PushObject(textkey)
  End Sub

  ''' <summary>
  ''' The result is True when the mode and verb are recognised and False for an unknown verb. The
  ''' error path leaves it True, so True does not mean the command succeeded.
  ''' </summary>
  Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
    On Error GoTo EarlyDie
    Hub = True
    LocalValve = True
    ' Option Compare Text makes these string cases case-insensitive, so "get" or "SET" also match.
    ' Any mode other than Get or Set falls through to the action verbs.
    Select Case moder
      Case "Get"
        Select Case verber
          ' Pushes the EnumIndex of the parent of the popped node.
          Case "Above"
            nodekey = PopLong()
            PushObject(CType(trNodes.Node(nodekey).Parent, TListProLibCtl.ITListNode).EnumIndex)
          ' Pushes row, then column. Both are -1 when no cell is active.
          Case "ActCell"
            If Grider.ActiveCell Is Nothing Then
              PushObject(-1)
              PushObject(-1)
            Else
              PushObject(Grider.ActiveCell.Row)
              PushObject(Grider.ActiveCell.Col)
            End If
          Case "ActRow"
            PushObject(Grider.ActiveRow.ToString)
          ' Pushes long2 and then the child count. With no children long2 stays 0. Otherwise long2
          ' is the EnumIndex of the last sibling of the item at nodekey + 1.
          Case "Below"
            nodekey = PopLong()
            long1 = CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).ChildrenCount
            long2 = 0
            If long1 < 1 Then
            Else
              long2 = CType(CType(trNodes.Node(nodekey + 1), TListProLibCtl.ITListNode).LastSibling, TListProLibCtl.ITListNode).EnumIndex
            End If
            PushObject(long2)
            PushObject(long1)
          Case "Cell"
            PushObject(Celler.Value.ToString)
          ' The column comes off first, then the row.
          Case "Cell?"
            long2 = PopLong()
            long1 = PopLong()
            PushLogical(Grider.HasCell(long1, long2))
          Case "CellH"
            PushObject(Celler.Height)
          Case "CellW"
            PushObject(Celler.Width)
          Case "CellX"
            PushObject(Celler.Left)
          Case "CellY"
            PushObject(Celler.Top)
          Case "Check"
            PushObject(CLng(Celler.CheckboxValue))
          Case "Checked"
            nodekey = PopLong()
            PushObject(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CheckboxValue)
          ' Pushes the fore colour, then the back colour. Set "Colors" pops back first, then fore.
          Case "Colors"
            nodekey = PopLong()
            PushObject(CType(trNodes.ItemForeColor(nodekey), Int32))
            PushObject(CType(trNodes.ItemBackColor(nodekey), Int32))
          Case "Cols"
            PushObject(Grider.Cols)
          Case "ColW"
            PushObject(coler.Width)
          Case "Cvalue"
            PushObject(coler.ValueName)
          Case "Enum"
            nodekey = PopLong()
            PushObject(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).EnumIndex)
          Case "Expanded"
            nodekey = PopLong()
            PushLogical(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Expanded)
          Case "First"
            nodekey = PopLong()
            PushObject(CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).FirstSibling, TListProLibCtl.ITListNode).EnumIndex)
          Case "Focus"
            nodekey = PopLong()
            PushObject(CType(trNodes.SelItemIndex(nodekey), Int32))
          Case "Focused"
            PushObject(CType(trNodes.SelItemCount, Int32))
          Case "Fpath"
            long1 = PopLong()
            PushObject(CType(trNodes.FullPath(long1), String))
          ' A negative node index asks whether the whole control has a grid; otherwise it asks
          ' about that item.
          Case "Grid?"
            nodekey = PopLong()
            If nodekey < 0 Then
              PushLogical(CType(trNodes.HasGrid, Boolean))
            Else
              PushLogical(CType(trNodes.ItemHasGrid(nodekey), Boolean))
            End If
          Case "Grow"
            long1 = PopLong()
            PushObject(Grider.RowToItemIndex(long1))
          Case "Grows"
            PushObject(Grider.Rows)
          Case "Hwnd"
            PushObject(trNodes.Handle.ToInt32)
          Case "Index"
            PushObject(CType(trNodes.ListIndex, Int32))
          Case "Last"
            nodekey = PopLong()
            PushObject(CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).LastSibling, TListProLibCtl.ITListNode).EnumIndex)
          Case "Listed"
            PushObject(CType(trNodes.ListCount, Int32))
          Case "Mark"
            nodekey = PopLong()
            PushObject(CType(trNodes.ItemMark(nodekey), Int32))
          Case "Next"
            nodekey = PopLong()
            If CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Next Is Nothing Then
              PushObject(-1)
            Else
              PushObject(CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Next, TListProLibCtl.ITListNode).EnumIndex)
            End If
          Case "New"
            PushObject(CType(trNodes.NewIndex, Int32))
          Case "Prev"
            nodekey = PopLong()
            If CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Prev Is Nothing Then
              PushObject(-1)
            Else
              PushObject(CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Prev, TListProLibCtl.ITListNode).EnumIndex)
            End If
          Case "RootOf"
            ' The popped value goes straight in as the root position.
            PushObject(CType(CType(trNodes.Root.Item(PopLong), TListProLibCtl.ITListNode).EnumIndex, Int32))
          Case "Roots"
            PushObject(CType(trNodes.Root.Count(), Int32))
          Case "RtitleW"
            PushObject(Grider.RowTitlesWidth)
          Case "Selected"
            nodekey = PopLong()
            PushLogical(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Selected)
          Case "SelC"
            PushLogical(coler.Selected)
          Case "SelD"
            PushLogical(Celler.Selected)
          Case "SelR"
            PushLogical(rower.Selected)
          Case "Tag"
            nodekey = PopLong()
            PushObject(CheckNull(CType(trNodes.ItemTag(nodekey), Object)))
          Case "Text"
            nodekey = PopLong()
            ' The "__Tree" value is what "Text", "Find" and "Member" treat as a node's text.
            PushObject(CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Values.Item("__Tree"), TListProLibCtl.TListValue).Value)
          Case "TopIdx"
            PushObject(CType(trNodes.TopIndex, Int32))
          ' The first popped value only picks the source. If it is negative, long1 is an item
          ' index into the tree; otherwise long1 is a row of the current Grider.
          Case "TxRow"
            nodekey = PopLong()
            long1 = PopLong()
            If nodekey < 0 Then
              PushObject(CheckNull(trNodes.FullItemString(long1)))
            Else
              PushObject(CheckNull(Grider.FullRowString(long1)))
            End If
          Case "Valued"
            nodekey = PopLong()
            ' The node index is popped before the value name, because PopObject runs as the call's
            ' second argument.
            PushObject(CType(trNodes.ItemHasValue(nodekey, PopObject), Boolean))
          Case "ValueOf"
            nodekey = PopLong()
            PushObject(CType(trNodes.ItemValues(nodekey, PopObject).Value, Object))
          Case "Values"
            nodekey = PopLong()
            PushObject(CType(trNodes.ItemValues(nodekey).Count, Int32))
          Case "Edits"
            PushObject(EditText)
            PushObject(ConverText)
          Case "PreKey"
            PushObject(PreKey)
          Case "Drags"
            PushObject(DragSitem)
            PushObject(DragTitem)
            PushObject(DragOps)
            PushObject(DragSource)
          ' "Button" and "Key" clear their field after pushing it. A second read gives 0 until
          ' another event arrives.
          Case "Button"
            PushObject(KeyMouser)
            KeyMouser = 0
          Case "Direct"
            PushObject(KeyDirect)
          Case "Key"
            PushObject(KeyPresser)
            KeyPresser = 0
          Case "Locn"
            PushObject(KeyX)
            PushObject(KeyY)
          Case "Shift"
            PushObject(KeyShift)
          Case "Current"
            PushObject(trNode)
          Case "VisibleF"
            PushLogical(Me.Visible)
          Case Else
            Hub = False
        End Select
      Case "Set"
        Select Case verber
          Case "Above"
            nodekey = PopLong()
            ' Pops the node to move, then the index of the node to become its parent.
            CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Parent = (CType(trNodes.Node(PopObject), TListProLibCtl.TListNode))
          Case "Bold"
            nodekey = PopLong()
            ' Late-bound through CObj, which needs Option Strict Off.
            CObj(trNodes.Node(nodekey)).FontBold = PopLogic()
          ' Pops the column, then the row, the same order as "Cell?" and "Cell".
          Case "Cact"
            long2 = PopLong()
            long1 = PopLong()
            Grider.Activate(long1, long2)
          Case "Cell"
            CType(Celler.Value, TListProLibCtl.TListValue).Value = PopObject
          ' The popped text is an image file path loaded into a Bitmap and converted to a
          ' StdPicture. An empty string clears the picture. "Dsel", "Img" and "ImgSel" follow the
          ' same rule.
          Case "Dpic"
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              Defer.Picture = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            Else
              Defer.Picture = Nothing
            End If
          Case "Dsel"
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              Defer.PictureSelected = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            Else
              Defer.PictureSelected = Nothing
            End If
          Case "CellRtf"
            Defer.RTFStyle = CType(PopObject, TListProLibCtl.ERTFStyle)
          Case "Check"
            Celler.CheckboxValue = PopObject
          Case "Checked"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).CheckboxValue = PopObject
          ' Pops the node, then the back colour, then the fore colour.
          Case "Colors"
            nodekey = PopLong()
            trNodes.ItemBackColor(nodekey) = PopLong()
            trNodes.ItemForeColor(nodekey) = PopLong()
          Case "Cols"
            Grider.Cols = PopLong()
          Case "ColW"
            coler.Width = PopLong()
          Case "Current"
            trNodes.ListIndex = PopObject
          Case "Cvalue"
            coler.ValueName = PopObject
          Case "Cvisible"
            coler.Visible = PopLogic()
          Case "Dactive"
            Defer.Activatable = PopLong()
          Case "DefAlign"
            CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef).Alignment = PopLong()
          Case "DefBack"
            CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef).BackColor = PopLong()
          Case "DefBcolor"
            CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef).BorderColor = PopLong()
          Case "DefBorder"
            CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef).BorderStyle = PopLong()
          Case "DefRtf"
            CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef).RTFStyle = PopLong()
          ' Pops picture alignment, text alignment and format string, in that order, into the
          ' current Defer.
          Case "Dformat"
            Defer.PictureAlignment = PopLong()
            Defer.TextAlignment = PopLong()
            Defer.Format = PopObject()
          Case "DragMode"
            trNodes.AutoDragMode = PopLong()
          Case "Expanded"
            nodekey = PopLong()
            logic1 = PopLogic()
            ' Errors from expanding are swallowed, and the handler is then pointed back at
            ' EarlyDie. LocalValve keeps the resulting ExpandEvent from being forwarded.
            On Error Resume Next
            CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Expanded = logic1
            On Error GoTo EarlyDie
          ' Pops ExpandNewItem, then ExpandChildren, then AutoExpand.
          Case "Expanding"
            trNodes.ExpandNewItem = PopLogic()
            trNodes.ExpandChildren = PopLogic()
            trNodes.AutoExpand = PopLong()
          Case "ExpandX"
            nodekey = PopLong()
            logic1 = PopLogic()
            On Error Resume Next
            trNodes.ExpandEx(nodekey) = logic1
            On Error GoTo EarlyDie
          ' As with Get "Grid?", a negative index targets the whole control.
          Case "Grid?"
            nodekey = PopLong()
            If nodekey < 0 Then
              trNodes.HasGrid = PopLogic
            Else
              trNodes.ItemHasGrid(nodekey) = PopLogic()
            End If
          Case "Grows"
            Grider.Rows = PopLong()
          Case "Gsort"
            long1 = PopLong()
            Grider.SortingStyle(long1) = PopLong()
          Case "Gsorted"
            Grider.Sorted = PopLong()
          Case "Gsorting"
            long1 = PopLong()
            Grider.SortingKey(long1) = PopObject()
          Case "GsortOrder"
            long1 = PopLong()
            Grider.SortingMethod(long1) = PopObject
          Case "Hidden"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Visible = PopLogic()
          Case "Img"
            nodekey = PopLong()
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Image = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            Else
              CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Image = Nothing
            End If
          Case "ImgSel"
            nodekey = PopLong()
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).SelectedImage = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            Else
              CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).SelectedImage = Nothing
            End If
          Case "Indent"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Indent = PopObject
          Case "Indexing"
            trNodes.CurrentIndexMethod = PopObject
          Case "Italic"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CellDef, TListProLibCtl.ITListCellDef).Font.Italic = PopLogic()
          Case "ItemFont"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CellDef, TListProLibCtl.ITListCellDef).Font.Name = PopObject()
          ' Pops shadow colour, highlight colour and line colour through PopColor, then the line
          ' style.
          Case "Lining"
            trNodes.TreeLinesShadowColor = PopColor()
            trNodes.TreeLinesHighlightColor = PopColor()
            trNodes.TreeLinesColor = PopColor()
            trNodes.TreeLinesStyle = PopLong()
          ' "Lsort" to "LsortOrder" act on the Lever chosen by "Level", popping the sort position
          ' before the value.
          Case "Lsort"
            long1 = PopLong()
            Lever.SortingStyle(long1) = PopLong()
          Case "Lsorted"
            Lever.Sorted = PopLong()
          Case "Lsorting"
            long1 = PopLong()
            Lever.SortingKey(long1) = PopObject()
          Case "LsortOrder"
            long1 = PopLong()
            Lever.SortingMethod(long1) = PopObject
          Case "Mark"
            nodekey = PopLong()
            trNodes.ItemMark(nodekey) = PopLong()
          ' Pops the mark slot, then a picture file path, then its tag.
          Case "Marks"
            long1 = PopLong()
            trNodes.MarkPicture(long1) = New Bitmap(CStr(PopObject))
            trNodes.MarkTag(long1) = PopObject()
          Case "MarkSeen"
            long1 = PopLong()
            trNodes.MarkedItemsAlwaysHidden(long1) = PopObject()
          Case "Mods"
            trNodes.Modifications = PopLong()
          Case "PlusMinus"
            nodekey = PopLong()
            trNodes.ItemPMPicType(nodekey) = PopLong()
          Case "RtitleW"
            Grider.RowTitlesWidth = PopLong()
          Case "SelColor"
            trNodes.SelForeColor = PopColor()
            trNodes.SelBackColor = PopColor()
          Case "Selected"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).Selected = PopObject()
          Case "SelMulti"
            trNodes.MultiSelect = PopObject()
          Case "SelUnder"
            nodekey = PopLong()
            trNodes.SelectEx(nodekey) = PopObject()
          Case "Sep"
            trNodes.PathSeparator = PopObject()
          Case "Shifting"
            trNodes.ShiftStep = PopObject()
          Case "ShowHidden"
            trNodes.ShowHiddenItems = PopObject()
          Case "Size"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CellDef, TListProLibCtl.ITListCellDef).Font.Size = PopObject()
          ' Pops the sort position first, then the node, then the style. "SortOrder" uses the same
          ' order.
          Case "Sort"
            long1 = PopLong()
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).SortingStyle(long1) = PopLong()
          Case "Sorted"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).Sorted = PopLong()
          ' An empty key text sets the node's sort key to Nothing rather than to an empty string.
          Case "Sorting"
            long1 = PopLong()
            nodekey = PopLong()
            nodetext = PopObject()
            If Len(nodetext) = 0 Then
              CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).SortingKey(long1) = Nothing
            Else
              CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).SortingKey(long1) = nodetext
            End If
          Case "SortOrder"
            long1 = PopLong()
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.TListNode).SortingMethod(long1) = PopLong()
          Case "Strike"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CellDef, TListProLibCtl.ITListCellDef).Font.Strikethrough = PopLogic()
          Case "Tag"
            nodekey = PopLong()
            CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Tag = PopObject
          Case "Text"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Values.Item("__Tree"), TListProLibCtl.TListValue).Value = PopObject
          Case "TopIdx"
            trNodes.TopIndex = PopLong()
          Case "Trigs"
            trNodes.TriggerEvents = PopLong()
          Case "Under"
            nodekey = PopLong()
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).CellDef, TListProLibCtl.ITListCellDef).Font.Underline = PopLogic()
          ' Pops the node, then the value name, then the new value.
          Case "ValueOf"
            nodekey = PopLong()
            nodetext = PopObject
            CType(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Values.Item(nodetext), TListProLibCtl.TListValue).Value = PopObject()
          ' Pops ViewStyleEx before ViewStyle.
          Case "View"
            trNodes.ViewStyleEx = PopLong()
            trNodes.ViewStyle = PopLong()
          Case "PreKey"
            PreKey = PopObject()
          ' Shows or hides this form itself, not just the control.
          Case "VisibleF"
            logic1 = PopLogic()
            If logic1 Then
              Me.Show()
            Else
              Me.Hide()
            End If
          Case Else
            Hub = False
        End Select
      ' Action verbs. Many of them select a cursor object, or push a result even though the mode
      ' is not "Get".
      Case Else
        Select Case verber
          Case "ActGrid"
            Grider = trNodes.ActiveGrid
          ' A negative relation key adds a top-level item; otherwise the text becomes a child of
          ' that node. The new item's index is available through Get "New".
          Case "Add"
            relatkey = PopLong()
            nodetext = PopObject
            If relatkey < 0 Then
              trNodes.AddItem(nodetext)
            Else
              CType(trNodes.Node(relatkey), TListProLibCtl.ITListNode).Add(nodetext, TListProLibCtl.ENodeRelation.trAddChild)
            End If
          ' Pops the position first, then the row text.
          Case "AddRow"
            long1 = PopLong()
            Grider.AddRow(PopObject(), long1)
          Case "Cell"
            long2 = PopLong()
            long1 = PopLong()
            ' Makes the cell at row long1, column long2 of the current Grider the target of the
            ' cell verbs.
            Celler = Grider.Cells(long1, long2)
          Case "CellDef"
            Defer = Celler.CellDef
          Case "CellEv"
            Celler = Cellev
          Case "CellGrid"
            Grider = Celler.Grid
          ' Turns the current Editor into a checkbox editor and makes its checkbox the Checker
          ' cursor for "Cking".
          Case "Ckbox"
            Editor.Style = TListProLibCtl.EEditInfoStyle.trInfoCheckbox
            Editor.Editable = TListProLibCtl.EEditable.trEditModeShow
            Checker = Editor.Checkbox
          ' Pops States, Appearance and Options, then the grayed, checked and unchecked picture
          ' paths. An empty path leaves that picture as it was, unlike "Dpic", which clears it.
          Case "Cking"
            Checker.States = PopLong()
            Checker.Appearance = PopLong()
            Checker.Options = PopLong()
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              Checker.GrayedPicture = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            End If
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              Checker.CheckedPicture = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            End If
            nodetext = PopObject
            If Len(nodetext) > 0 Then
              Checker.UncheckedPicture = CType(VB6.ImageToIPicture(New Bitmap(nodetext)), stdole.StdPicture)
            End If
          Case "Clear"
            trNodes.Clear()
          Case "Cmove"
            coler.MoveTo(PopLong())
          Case "ColDef"
            Defer = coler.CellDef
          Case "Column"
            long1 = PopLong()
            coler = Grider.ColDefs.Item(CInt(long1))
          Case "NameCol"
            coler = Grider.ColDefs.Item(PopObject)
          Case "Default"
            Defer = CType(trNodes.DefItemCellDef, TListProLibCtl.TListCellDef)
          ' Pops height, width, top and left, in that order.
          Case "DimWin"
            long4 = PopLong()
            long3 = PopLong()
            long2 = PopLong()
            long1 = PopLong()
            trNodes.Left = long1
            trNodes.Top = long2
            trNodes.Width = long3
            trNodes.Height = long4
          Case "Editing"
            long1 = PopLong()
            trNodes.ItemEditText(long1) = PopLong()
          ' Pops the third FindValue argument, then long2, long1 and the search text, and searches
          ' only "__Tree". A long2 of -1 becomes ListCount. For example, popping 0 and then -1
          ' gives long2 = ListCount and searches from long1 onward. The found index is pushed.
          Case "Find"
            long3 = PopLong()
            long2 = PopLong()
            If long2 = -1 Then
              long2 = trNodes.ListCount
            End If
            long1 = PopLong()
            relates = PopObject()
            PushObject(CType(trNodes.FindValue(relates, long3, long1, long2, "__Tree"), Int32))
          ' A numeric key is taken as an item index: "12" pushes 12 with no search. Any other
          ' non-empty text is searched in the "Key" value. An empty key pushes the string "-1",
          ' not a number.
          Case "FindKey"
            objecter = PopObject()
            If IsNumeric(objecter) Then
              PushObject(CLng(objecter))
            ElseIf Len(objecter) > 0 Then
              PushObject(CType(trNodes.FindValue(objecter, Nothing, 0, -1, "Key"), Int32))
            Else
              PushObject("-1")
            End If
          ' Same as "Find", but the name of the value to search is popped between long3 and long2.
          Case "FindValue"
            long3 = PopLong()
            nodetext = PopObject()
            long2 = PopLong()
            If long2 = -1 Then
              long2 = trNodes.ListCount
            End If
            long1 = PopLong()
            relates = PopObject()
            PushObject(CType(trNodes.FindValue(relates, long3, long1, long2, (nodetext)), Int32))
          Case "Focus"
            trNodes.Focus()
          ' A negative index selects the control-wide grid; otherwise it selects that item's grid.
          Case "Grid"
            nodekey = PopLong()
            If nodekey < 0 Then
              Grider = trNodes.Grid
            Else
              Grider = CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Grid
            End If
          Case "Grow"
            long1 = PopLong()
            rower = Grider.RowDefs.Item(CInt(long1))
          Case "Gtitles"
            Grider.ShowColTitles = PopLogic()
            Grider.ShowRowTitles = PopLogic()
          Case "Level"
            long1 = PopLong()
            Lever = trNodes.LevelDefs.Item(long1)
          ' Load errors are swallowed, so a missing or unreadable source leaves the tree as it was
          ' and raises no error.
          Case "Load"
            On Error Resume Next
            trNodes.LoadData(PopObject())
            On Error GoTo EarlyDie
          ' Inserts the buffer from "CopyItem" at the popped position, then frees it.
          Case "LoadItem"
            long1 = PopLong()
            trNodes.Add(long1) = TreeBuf
            trNodes.FreeBuffer(TreeBuf)
          ' Pops the pattern, the node index and the input text, stores the text and pattern on
          ' the node, and builds a tree of every regex match below it.
          Case "Match"
            relates = PopObject
            long1 = PopLong()
            nodetext = PopObject
            CType(CType(trNodes.Node(long1), TListProLibCtl.ITListNode).Values.Item("Input"), TListProLibCtl.TListValue).Value = nodetext
            CType(CType(trNodes.Node(long1), TListProLibCtl.ITListNode).Values.Item("Pattern"), TListProLibCtl.TListValue).Value = relates
            Dim matchnode, capnode, groupnode, grpcapnode As Long
            ' Each match gets a child labelled "<index length>", with child nodes for its captures
            ' "{...}" and its groups "(...)". Each group also gets children for its own captures.
            ' Group 0 is always present because it is the whole match.
            For Each act As Match In Regex.Matches(nodetext, relates)
              ' The index is padded on the left to three characters. A match at index 5 with
              ' length 3 gives "<  5 3>", and index 1234 shows as "234". The "Index" value always
              ' keeps the full number.
              CType(trNodes.Node(long1), TListProLibCtl.ITListNode).Add("<" & Strings.Right("  " & CStr(act.Index()), 3) & " " & CStr(act.Length()) & ">", TListProLibCtl.ENodeRelation.trAddChild)
              matchnode = trNodes.NewIndex
              CType(CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Values.Item("Index"), TListProLibCtl.TListValue).Value = CStr(act.Index())
              CType(CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Values.Item("Length"), TListProLibCtl.TListValue).Value = CStr(act.Length())
              CType(CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Values.Item("Success"), TListProLibCtl.TListValue).Value = CStr(act.Success())
              CType(CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Values.Item("Value"), TListProLibCtl.TListValue).Value = act.Value
              For capidx As Integer = 0 To act.Captures.Count - 1
                CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Add("{" & Strings.Right("  " & CStr(act.Captures(capidx).Index), 3) & " " & CStr(act.Captures(capidx).Length) & "}", TListProLibCtl.ENodeRelation.trAddChild)
                capnode = trNodes.NewIndex
                CType(CType(trNodes.Node(capnode), TListProLibCtl.ITListNode).Values.Item("Index"), TListProLibCtl.TListValue).Value = CStr(act.Captures(capidx).Index)
                CType(CType(trNodes.Node(capnode), TListProLibCtl.ITListNode).Values.Item("Length"), TListProLibCtl.TListValue).Value = CStr(act.Captures(capidx).Length)
                CType(CType(trNodes.Node(capnode), TListProLibCtl.ITListNode).Values.Item("Value"), TListProLibCtl.TListValue).Value = act.Captures(capidx).Value
              Next capidx
              For grpidx As Integer = 0 To act.Groups.Count - 1
                Dim rxg As Group = act.Groups(grpidx)
                CType(trNodes.Node(matchnode), TListProLibCtl.ITListNode).Add("(" & Strings.Right("  " & CStr(rxg.Index()), 3) & " " & CStr(rxg.Length()) & ")", TListProLibCtl.ENodeRelation.trAddChild)
                groupnode = trNodes.NewIndex
                CType(CType(trNodes.Node(groupnode), TListProLibCtl.ITListNode).Values.Item("Index"), TListProLibCtl.TListValue).Value = CStr(rxg.Index())
                CType(CType(trNodes.Node(groupnode), TListProLibCtl.ITListNode).Values.Item("Length"), TListProLibCtl.TListValue).Value = CStr(rxg.Length())
                CType(CType(trNodes.Node(groupnode), TListProLibCtl.ITListNode).Values.Item("Success"), TListProLibCtl.TListValue).Value = CStr(rxg.Success())
                CType(CType(trNodes.Node(groupnode), TListProLibCtl.ITListNode).Values.Item("Value"), TListProLibCtl.TListValue).Value = rxg.Value
                For grpcapidx As Integer = 0 To rxg.Captures.Count - 1
                  CType(trNodes.Node(groupnode), TListProLibCtl.ITListNode).Add("{" & Strings.Right("  " & CStr(rxg.Captures(grpcapidx).Index), 3) & " " & CStr(rxg.Captures(grpcapidx).Length) & "}", TListProLibCtl.ENodeRelation.trAddChild)
                  grpcapnode = trNodes.NewIndex
                  CType(CType(trNodes.Node(grpcapnode), TListProLibCtl.ITListNode).Values.Item("Index"), TListProLibCtl.TListValue).Value = CStr(rxg.Captures(grpcapidx).Index)
                  CType(CType(trNodes.Node(grpcapnode), TListProLibCtl.ITListNode).Values.Item("Length"), TListProLibCtl.TListValue).Value = CStr(rxg.Captures(grpcapidx).Length)
                  CType(CType(trNodes.Node(grpcapnode), TListProLibCtl.ITListNode).Values.Item("Value"), TListProLibCtl.TListValue).Value = rxg.Captures(grpcapidx).Value
                Next grpcapidx
              Next grpidx
            Next
          ' Pushes the EnumIndex of the first child whose "__Tree" text equals the popped text.
          ' Under Option Compare Text the comparison ignores case. It pushes 0 when no child
          ' matches.
          Case "Member"
            nodekey = PopLong()
            nodetext = PopObject
            long1 = 0
            For Each curnode In CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Children
              If CType(curnode.Values.Item("__Tree"), TListProLibCtl.TListValue).Value = nodetext Then
                long1 = curnode.EnumIndex
                Exit For
              End If
            Next
            PushObject(long1)
          Case "MoveItem"
            long3 = PopLong()
            long2 = PopLong()
            long1 = PopLong()
            ' Pushes whatever MoveItem returns for source long1, with long2 and long3 passed as
            ' given.
            PushObject(trNodes.MoveItem(long1, long2, long3))
          Case "Redraw"
            trNodes.Redraw = PopLogic()
          Case "Refresh"
            trNodes.Refresh()
          Case "Update"
            ' Redraws every item, from 0 through ListCount - 1.
            trNodes.RefreshItems(0, trNodes.ListCount - 1)
          Case "Remove"
            nodekey = PopLong()
            trNodes.RemoveItem(nodekey)
          Case "RowDef"
            Defer = rower.CellDef
          Case "RowEv"
            rower = Rowev
          Case "RowGrid"
            Grider = rower.Grid
          Case "RtitleDef"
            Defer = Grider.RowTitleCellDef
          Case "Save"
            trNodes.SaveData(PopObject)
          ' The buffer stays in TreeBuf until "LoadItem" frees it. A second CopyItem before that
          ' replaces the handle.
          Case "CopyItem"
            long1 = PopLong()
            TreeBuf = trNodes.CopyItem(long1)
          ' Pushes value then name for each value, and pushes the total item count last, so it
          ' comes off first. For example, three values push six items and then 6.
          Case "*Values"
            Dim v As TListProLibCtl.TListValue
            nodekey = PopLong()
            For Each v In CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Values
              PushObject(v.Value)
              PushObject(v.ValueName)
            Next
            PushObject(CType(trNodes.Node(nodekey), TListProLibCtl.ITListNode).Values.Count * 2)
          Case "Window"
            trNodes.Visible = PopObject()
          Case "Backing"
            FormBacking(Me)
          ' "Off" and "On" nest. Only the "On" that brings TreeCounter below 1 re-enables events,
          ' and the counter is clamped at 0.
          Case "Off"
            EvBypass = True
            TreeCounter = TreeCounter + 1
          Case "On"
            TreeCounter = TreeCounter - 1
            If TreeCounter < 1 Then
              EvBypass = False
              TreeCounter = 0
            End If
          Case "Reset"
            TreeCounter = 0
            EvBypass = False
          Case Else
            Hub = False
        End Select
    End Select
    ' Cleared on the normal exit so that user expansions are forwarded again.
    LocalValve = False
    On Error GoTo 0
    Exit Function
' The error source is tagged with mode and verb, e.g. ".../StdPres Hub/Set/Cols". If GlobalError
' returns True, execution resumes after the failing statement inside the same branch. Otherwise
' LocalValve is cleared and Hub returns with its value unchanged.
EarlyDie:
    If GlobalError(Err.Number, Err.Source() & "/StdPres Hub/" & moder & "/" & verber, Err.Description()) Then
      Resume Next
    End If
    LocalValve = False
    Exit Function
  End Function

  Private Sub trNodes_AfterEditing(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_AfterEditingEvent) Handles trNodes.AfterEditing
    ' No "Edited" event is raised when the converted text equals the node's current text, case
    ' and all, so the engine only hears about real changes.
    If StrComp(e.vConvertedText, CType(trNodes.Node(e.itemIndex), TListProLibCtl.ITListNode)._Text, CompareMethod.Binary) = 0 Then
      Exit Sub
    End If
    ' Store the item and both texts before raising "Edited", so the receiver can read them with
    ' Get "Current" and "Edits".
    trNode = e.itemIndex
    ConverText = e.vConvertedText
    EditText = e.vEditedText
    PresEvents(MepId, MepStr, "Edited")
  End Sub

  Private Sub trNodes_AutoDragComplete1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_AutoDragCompleteEvent) Handles trNodes.AutoDragComplete
    '-- Data fields populated: lSourceItem, sourceOleDragFlags, SourceHwnd
    DragSource = "Same"
    ' The sender's text is what Get "Drags" later reports as the drag source.
    DragSource = sender.ToString
    ' Only the source item is recorded. DragTitem keeps whatever the last DragDropEx set.
    DragSitem = e.lSourceItem
    PresEvents(MepId, MepStr, "AutoDone")
  End Sub

  Private Sub trNodes_AutoDragRequest1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_AutoDragRequestEvent) Handles trNodes.AutoDragRequest
    '-- Data fields populated: lSourceHwnd, sourceItem, sourceOleDragFlags
    DragSitem = e.sourceItem
    PresEvents(MepId, MepStr, "AutoRequest")
  End Sub

  Private Sub trNodes_Collapse(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_CollapseEvent) Handles trNodes.Collapse
    '-- Data fields populated: vTextRef, itemIndex
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "Collapse")
  End Sub

  ''' <summary>
  ''' No item index is recorded, so Get "Current" still reports the node from the previous event.
  ''' </summary>
  Private Sub trNodes_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles trNodes.DblClick
    PresEvents(MepId, MepStr, "DblClick")
  End Sub

  ''' <summary>
  ''' Clears the key memory and the "Off" nesting, so events are forwarded from the first user
  ''' action.
  ''' </summary>
  Private Sub StdPres_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    EvBypass = False
    '====Reset the key memory blocks
    KeyPresser = 0 : KeyMouser = 0 : KeyX = 0 : KeyY = 0 : KeyShift = 0 : KeyDirect = 0
    EvBypass = False
    TreeCounter = 0
  End Sub

  Private Sub trNodes_DragDropEx(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_DragDropExEvent) Handles trNodes.DragDropEx
    '-- Data fields populated: x, y, lTargetItem
    KeyX = e.x
    KeyY = e.y
    DragTitem = e.lTargetItem
    PresEvents(MepId, MepStr, "Drag")
  End Sub

  Private Sub trNodes_EditingKeyPress(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_EditingKeyPressEvent) Handles trNodes.EditingKeyPress
    '-- Data fields populated: cancel, itemIndex, keyAscii
    trNode = e.itemIndex
    KeyPresser = e.keyAscii
    PresEvents(MepId, MepStr, "EditKey")
  End Sub

  Private Sub trNodes_ExpandEvent(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_ExpandEvent) Handles trNodes.ExpandEvent
    ' Expansions caused by Hub's own commands are dropped here. Only those from outside Hub reach
    ' the receiver.
    If LocalValve Then Exit Sub
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "Expand")
  End Sub

  Private Sub trNodes_GridCellActivate(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_GridCellActivateEvent) Handles trNodes.GridCellActivate
    '-- Data fields populated: vTextRef, objGridCell
    Cellev = e.objGridCell
    PresEvents(MepId, MepStr, "CellAct")
  End Sub

  Private Sub trNodes_GridCellClick1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_GridCellClickEvent) Handles trNodes.GridCellClick
    '-- Data fields populated: button, lParam
    KeyMouser = e.button
    PresEvents(MepId, MepStr, "CellClick")
  End Sub

  Private Sub trNodes_ItemClick1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_ItemClickEvent) Handles trNodes.ItemClick
    '-- Data fields populated: vTextRef, itemIndex
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "NodeClick")
  End Sub

  Private Sub trNodes_ItemDblClick1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_ItemDblClickEvent) Handles trNodes.ItemDblClick
    '-- Data fields populated: vTextRef, itemIndex, sourceOleDragFlags
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "NodeDclick")
  End Sub

  Private Sub trNodes_MarkClick1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_MarkClickEvent) Handles trNodes.MarkClick
    '-- Data fields populated: itemIndex, sourceOleDragFlags
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "MarkClick")
  End Sub

  Private Sub trNodes_MarkDblClick1(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_MarkDblClickEvent) Handles trNodes.MarkDblClick
    '-- Data fields populated: cancel, itemIndex, sourceOleDragFlags
    trNode = e.itemIndex
    PresEvents(MepId, MepStr, "MarkDclick")
  End Sub

  ''' <summary>
  ''' Raises no event. It only records the button and position for a later Get "Button" or "Locn".
  ''' </summary>
  Private Sub trNodes_MouseDownEvent(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_MouseDownEvent) Handles trNodes.MouseDownEvent
    '-- Data fields populated: button, x, y
    KeyMouser = e.button
    KeyX = e.x
    KeyY = e.y
  End Sub

  ''' <summary>
  ''' Raises no event either. It also stores the shift state for Get "Shift".
  ''' </summary>
  Private Sub trNodes_MouseWheelEvent(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_MouseWheelEvent) Handles trNodes.MouseWheelEvent
    '-- Data fields populated: shift, x, y, button
    KeyMouser = e.button
    KeyShift = e.shift
    KeyX = e.x
    KeyY = e.y
  End Sub

  ''' <summary>
  ''' Editing is allowed only on a selected node. Any other node is vetoed with cancel = 1 and no
  ''' "Editing" event is raised.
  ''' </summary>
  Private Sub trNodes_RequestEditing(ByVal sender As Object, ByVal e As AxTListProLibCtl._DTList8Events_RequestEditingEvent) Handles trNodes.RequestEditing
    '-- Data fields populated: cancel, defEdit, itemIndex, itemType, key
    If CType(trNodes.Node(e.itemIndex), TListProLibCtl.ITListNode).Selected Then
      trNode = e.itemIndex
      PresEvents(MepId, MepStr, "Editing")
    Else
      e.cancel = 1
    End If
  End Sub
End Class
