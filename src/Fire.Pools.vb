' The Fire form keeps two tree-list pools: valPool holds named values and methPool holds methods.
' Each pool has a hashtable (ValsIdx, MethIdx) that maps a name to its node index. NewValue and
' NewMethod add a child node and record its index, while SetValue, GetValue and GetMethod find it
' again through FindPool and then check a node field before using it. The Clear and Insure
' routines reset a pool to one unsorted root. Other helpers split a command line and paths, build
' a target name from a wildcard pattern, switch redraw on the three pools, and pass command
' strings to Interpret.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports TListProLibCtl
Partial Public Class Fire
	Inherits System.Windows.Forms.Form
	Public WithEvents dlgSetBinSave As System.Windows.Forms.SaveFileDialog
	Public WithEvents cmdDoing As System.Windows.Forms.Button
	Public WithEvents txtCore As System.Windows.Forms.TextBox
	Public WithEvents txtDoing As System.Windows.Forms.TextBox
	Public WithEvents txtOut1 As System.Windows.Forms.TextBox
	Public WithEvents txtOut2 As System.Windows.Forms.TextBox
	Public WithEvents txtEvent As System.Windows.Forms.TextBox
	Public WithEvents cmdDo As System.Windows.Forms.Button
	Public WithEvents cmdExit As System.Windows.Forms.Button
	Public WithEvents lblStop As System.Windows.Forms.Label
	Public WithEvents lblError As System.Windows.Forms.Label
	Public WithEvents lblRunning As System.Windows.Forms.Label
	''' <summary>
	''' Splits CmdLine on runs of spaces and tabs into ArgArray from index 1 up, and returns the
	''' count. Once MaxArgs arguments are filled, CmdLine (ByRef) is cut to start at the next
	''' argument. For example, "a  bc d" with MaxArgs 2 gives "a", "bc", leaves CmdLine as "d", and
	''' returns 2. ArgArray needs at least MaxArgs+1 slots.
	''' </summary>
	Public Function GetCommandLine(ByRef CmdLine As String, ByVal MaxArgs As Integer, ByRef ArgArray() As String) As Integer
		
		Dim i As Integer
		Dim c As String
		Dim NumArgs As Integer
		Dim InArg As Boolean
		Dim CmdLnLen As Integer
		
		NumArgs = 0
		InArg = False
		
		'Remove quotes encasing the entire command line
		If VB.Left(CmdLine, 1) = VB.Chr(34) Then
			CmdLine = VB.Mid(CmdLine, 2, Len(CmdLine) - 2)
		End If
		
		'Parse command line into arguments
		CmdLnLen = Len(CmdLine)
		For i = 1 To CmdLnLen
			c = VB.Mid(CmdLine, i, 1)
			
			If (c <> " " And c <> VB.Chr(9)) Then
				If Not InArg Then
					If NumArgs = MaxArgs Then
						CmdLine = VB.Mid(CmdLine, i)
						Exit For
					End If
					
					NumArgs = NumArgs + 1
					ArgArray(NumArgs) = ""
					InArg = True
				End If
				
				ArgArray(NumArgs) = ArgArray(NumArgs) & c
			Else
				InArg = False
			End If
		Next i
		
		'Return number of total args parsed
		GetCommandLine = NumArgs
		
	End Function
	''' <summary>
	''' Opens a handle to the current process, applies dwPriorityClass, and closes the handle. If
	''' the handle is 0, the function keeps its default result of False.
	''' </summary>
	Public Function ChangePriority(ByRef dwPriorityClass As Integer) As Boolean
		Dim ProcessHandle As Integer
		ProcessHandle = OpenProcess(&H200, -1, GetCurrentProcessId())
		
		If ProcessHandle = 0 Then
			
		Else
			Dim setResult As Integer
			setResult = SetPriorityClass(ProcessHandle, dwPriorityClass)
			CloseHandle(ProcessHandle)
			
			ChangePriority = setResult <> 0 '-- True if priority changed
		End If
	End Function
	''' <summary>
	''' Overwrites _Value when the name is indexed and its node has a non-empty _Name. In any other
	''' case it appends a new node through NewValue.
	''' </summary>
	Public Sub SetValue(ByVal setter As String, ByVal dataval As String)
		Dim vidx As Long
		vidx = 0
		' With only the root in the pool there are no values, so the lookup is skipped.
		If valPool.ListCount > 1 Then vidx = FindPool(setter, valPool, ValsIdx)
		If vidx > 0 Then
			If VB.Len(valPool.Node(CInt(vidx)).Values.Item("_Name").Value) > 0 Then
			Else
				vidx = 0
			End If
		End If
		If vidx > 0 Then
			valPool.Node(CInt(vidx)).Values.Item("_Value").Value = dataval
		Else
			NewValue(setter, dataval)
		End If
	End Sub
	''' <summary>
	''' Returns "" for a name that is not indexed or whose node has an empty _Name.
	''' </summary>
	Public Function GetValue(ByVal gvals As String) As String
		Dim vidx As Long
		vidx = 0
		GetValue = ""
		If valPool.ListCount > 1 Then vidx = FindPool(gvals, valPool, ValsIdx)
		If vidx > 0 Then
			If VB.Len(valPool.Node(CInt(vidx)).Values.Item("_Name").Value) > 0 Then
			Else
				vidx = 0
			End If
		Else
			'-- Do default values on selected keys
			
		End If
		If vidx > 0 Then
			GetValue = valPool.Node(CInt(vidx)).Values.Item("_Value").Value
		Else
			GetValue = ""
		End If
	End Function
	''' <summary>
	''' Appends a child under node LastVal and reads its index from NewIndex right after Add. _Lock
	''' is stored as "0" when lockr is True and "-1" otherwise. Hashtable.Add throws on a key that
	''' is already present, so each name may be added only once.
	''' </summary>
	Private Sub NewValue(ByVal namr As String, ByVal datav As String, Optional ByVal lockr As Boolean = False)
		Dim vidx As Long
		
		
		valPool.Node(CInt(LastVal)).Add(namr, ENodeRelation.nrChild)
		vidx = valPool.NewIndex
		
		valPool.Node(CInt(vidx)).Values.Item("_Name").Value = namr
		valPool.Node(CInt(vidx)).Values.Item("_Value").Value = datav
		valPool.Node(CInt(vidx)).Values.Item("_Lock").Value = VB.IIf(lockr, "0", "-1")
		
		ValsIdx.Add(namr, vidx)
		
	End Sub
	Private Sub ValueEnum(ByVal valstr As String, ByVal dovals As Boolean, ByVal donumer As Boolean, ByVal seekf As String)
		' For each pool value whose name begins with valstr and whose value holds seekf (any value
		' when seekf is empty), pushes its value and/or its pool number; then the count found.
		Dim vidx As Integer
		' Matches are pushed value first, then index. The count is pushed last, so it ends up on
		' top. Under Option Compare Text the prefix test ignores case, and an empty valstr matches
		' every named node.
		Dim found As Integer = 0
		For vidx = 1 To valPool.ListCount - 1
			string4 = CheckNull(valPool.Node(vidx).Values.Item("_Name").Value)
			string5 = CheckNull(valPool.Node(vidx).Values.Item("_Value").Value)
			If Len(string4) > 0 And VB.Left(string4, Len(valstr)) = valstr And (Len(seekf) = 0 Or InStr(string5, seekf) > 0) Then
				If dovals Then PushObject(string5)
				If donumer Then PushObject(vidx)
				found = found + 1
			End If
		Next vidx
		PushObject(found)
	End Sub
	''' <summary>
	''' Returns the node index only when its _Verb is non-empty, and 0 otherwise. There is no
	''' ListCount guard here, unlike the value lookups.
	''' </summary>
	Public Function GetMethod(ByVal gmeth As String) As Long
		Dim vidx As Long
		vidx = FindPool(gmeth, methPool, MethIdx)
		If vidx > 0 Then
			If VB.Len(methPool.Node(CInt(vidx)).Values.Item("_Verb").Value) > 0 Then
			Else
				vidx = 0
			End If
		Else
			
		End If
		GetMethod = vidx
	End Function


	''' <summary>
	''' The result is the index stored in the hashtable for polsrch. A name with no entry returns 0.
	''' </summary>
	Private Function FindPool(ByVal polsrch As String, ByVal pooltr As AxTListProLibCtl.AxTList, ByVal poolha As Hashtable) As Long
		
		Dim tbidx As String
		Dim tidx As Object
		Dim vkey As Object
		Dim chars As Long
		Dim tokser As Long
		Dim nexidx As Long
		Dim remainder As String
		Dim noneed As Boolean
		Dim Current As Long
		Current = 0
		FindPool = 0
		tidx = poolha.Item(polsrch)
		If IsNothing(tidx) Then
			If (0) Then '-- new bone lines
				remainder = polsrch
				If pooltr.ListCount > 1 Then
					noneed = False
					Do
						If pooltr.HasSubItems(CInt(Current)) Then
							vkey = pooltr.Node(CInt(Current)).Children
							Current = vkey.Item(vkey.Count - 1).EnumIndex
TrySibling: 
							tbidx = pooltr.Node(CInt(Current)).Values.Item("__Tree").Value
							Select Case StrComp(tbidx, remainder, CompareMethod.Text)
								Case -1
									chars = Len(tbidx)
									If VB.Left(remainder, chars) = tbidx Then
										remainder = VB.Right(remainder, Len(remainder) - Len(tbidx))
									Else
										noneed = True
									End If
								Case 0
									tokser = Current
									noneed = True
								Case 1
									chars = Len(tbidx)
									If VB.Left(remainder, chars) = tbidx Then
										remainder = VB.Right(remainder, Len(remainder) - Len(tbidx))
									Else
										nexidx = pooltr.ItemPrevSibling(CInt(Current))
										If nexidx < 0 Then
											noneed = True
										Else
											Current = nexidx
											GoTo TrySibling
										End If
									End If
							End Select
						Else
							noneed = True
						End If
					Loop Until noneed
					FindPool = tokser
				End If
			Else
				
			End If
		Else
			FindPool = tidx
		End If
	End Function
	''' <summary>
	''' Mirrors NewValue for methods: it appends under LastMeth, fills _Verb, _Name, _Type and
	''' _Action, and indexes the node by verb.
	''' </summary>
	Private Sub NewMethod(ByVal methr As String, ByVal namr As String, ByVal typr As String, ByVal contx As String)
		Dim tidx As Long
		methPool.Node(CInt(LastMeth)).Add(methr, ENodeRelation.nrChild)
		tidx = methPool.NewIndex
		methPool.Node(CInt(tidx)).Values.Item("_Verb").Value = methr
		methPool.Node(CInt(tidx)).Values.Item("_Name").Value = namr
		methPool.Node(CInt(tidx)).Values.Item("_Type").Value = typr
		methPool.Node(CInt(tidx)).Values.Item("_Action").Value = contx
		MethIdx.Add(methr, tidx)
	End Sub
	''' <summary>
	''' Reads the field directly with no check, so methnum should be a non-zero result from
	''' GetMethod.
	''' </summary>
	Public Function MethodType(ByVal methnum As Long) As String
		MethodType = methPool.Node(CInt(methnum)).Values.Item("_Type").Value
	End Function
	Public Function MethodText(ByVal methnum As Long) As String
		MethodText = methPool.Node(CInt(methnum)).Values.Item("_Action").Value
	End Function
	''' <summary>
	''' Creates the root only when the pool is empty. Sorting is disabled so that children keep
	''' their insertion order.
	''' </summary>
	Private Sub InsureMeth()
		If methPool.ListCount > 0 Then Exit Sub
		methPool.AddItem("Methods")
		methPool.Node(ENodePosition.npRoot).Sorted = ESortState.sosDisabled
	End Sub
	Private Sub InsureVals()
		If valPool.ListCount > 0 Then Exit Sub
		valPool.AddItem("Values")
		valPool.Node(ENodePosition.npRoot).Sorted = ESortState.sosDisabled
	End Sub
	''' <summary>
	''' Redraw stays off while the pool is emptied and the root is rebuilt, and the index is cleared
	''' to match.
	''' </summary>
	Private Sub ClearMeth()
		DrawOff()
		methPool.Clear()
		InsureMeth()
		MethIdx.Clear()
		DrawOn()
	End Sub
	Private Sub ClearVals()
		DrawOff()
		valPool.Clear()
		InsureVals()
		ValsIdx.Clear()
		DrawOn()
	End Sub
	''' <summary>
	''' Scans String8 for its last backslash and stores everything up to and including it in
	''' String9. For example, C:\a\b.txt gives C:\a\. With no backslash, String9 is "".
	''' </summary>
	Private Sub SplitFilePrefix()
		String9 = ""
		long5 = 0
		Do
			long6 = InStr(long5 + 1, String8, "\")
			If long6 = 0 Then Exit Do
			long5 = long6
		Loop 
		If long5 > 0 Then String9 = VB.Left(String8, long5)
	End Sub
	''' <summary>
	''' Does the same for String0 and also keeps the remainder. For example, D:\out\*.bak gives
	''' String3 = D:\out\ and String4 = *.bak.
	''' </summary>
	Private Sub SplitDestPrefix()
		String3 = ""
		long5 = 0
		Do 
			long6 = InStr(long5 + 1, String0, "\")
			If long6 = 0 Then Exit Do
			long5 = long6
		Loop 
		If long5 > 0 Then String3 = VB.Left(CStr(String0), long5)
		String4 = VB.Right(CStr(String0), Len(String0) - Len(String3))
	End Sub
	''' <summary>
	''' Applies the pattern in String4 to the name in dirnx, with long3 as the read position in
	''' dirnx. A ? copies one character. A * copies up to the next dot or the end. Any other
	''' character is written as-is and skips one source character. For example, report.txt with
	''' *.bak: * copies "report" and stops at the dot, "." moves long3 to 8, and "bak" follows,
	''' giving report.bak.
	''' </summary>
	Private Function DeriveTarget() As String
		Dim sourceChar As String
		Dim patternChar As String
		long3 = 1
		DeriveTarget = ""
		For long1 = 1 To Len(String4)
			patternChar = Mid(String4, long1, 1)
			Select Case patternChar
				Case "?"
					DeriveTarget = DeriveTarget & Mid(dirnx, long3, 1)
					long3 = long3 + 1
				Case "*"
					For long4 = 1 To Len(dirnx) - long3 + 1
						sourceChar = Mid(dirnx, long3, 1)
						If sourceChar = "." Then Exit For
						DeriveTarget = DeriveTarget & sourceChar
						long3 = long3 + 1
					Next long4
				Case Else
					DeriveTarget = DeriveTarget & patternChar
					long3 = long3 + 1
			End Select
		Next long1
	End Function
	Public Sub Expander(ByVal exper As Boolean)

	End Sub
	''' <summary>
	''' DrawOff and DrawOn bracket bulk changes so that the three pools do not repaint per item.
	''' </summary>
	Public Sub DrawOff()
		mepPool.Redraw = False
		valPool.Redraw = False
		methPool.Redraw = False
	End Sub
	Public Sub DrawOn()
		mepPool.Redraw = True
		valPool.Redraw = True
		methPool.Redraw = True
	End Sub
	''' <summary>
	''' Repaints every item in each pool, from 0 to ListCount-1.
	''' </summary>
	Public Sub Drawn()
		mepPool.RefreshItems(0, mepPool.ListCount - 1)
		methPool.RefreshItems(0, methPool.ListCount - 1)
		valPool.RefreshItems(0, valPool.ListCount - 1)
	End Sub
	''' <summary>
	''' When interpretation is already running without error, PushCurrent saves the current state
	''' and Verb/Position are replaced without calling Interpret again here. When idle, it starts
	''' Interpret at position 1. After an error it shows the core and object list. It returns True
	''' only when no error is set.
	''' </summary>
	Public Function Run(ByVal actupon As String) As Boolean
		
		'-- Run perculiar command or command string
		If Interpreting And Not InterpretError Then
			'-- Already busy: handle this command later
			PushCurrent()
			Verb = actupon
			Position = 1 '-- start interpretation
		Else
			'-- Idle
			Verb = actupon
			Position = 1
			Interpret()
		End If
		
		If InterpretError Then
			ShowCore()
			FillObjList()
		End If
		
		Return Not InterpretError
		
	End Function
	''' <summary>
	''' Works the same way as Run, except that interpretation starts at the given position instead
	''' of 1.
	''' </summary>
	Public Function Resuming(ByVal actupon As String, ByVal interping As Integer) As Boolean
		
		'-- Run perculiar command or command string
		If Interpreting And Not InterpretError Then
			'-- Already busy: handle this command later
			PushCurrent()
			Verb = actupon
			Position = interping '-- start interpretation
		Else
			'-- Idle
			Verb = actupon
			Position = interping
			Interpret()
		End If
		
		If InterpretError Then
			ShowCore()
			FillObjList()
		End If
		Return Not InterpretError
		
	End Function
End Class
