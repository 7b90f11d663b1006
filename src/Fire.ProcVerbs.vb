' Runs the debugging display, a wrap-tolerant millisecond clock, and two verb dispatchers for the
' Fire form's script engine. SupProc and SupStack take a verb name, pop their operands from the
' shared data stack and push results back. They return False for an unknown verb so the caller can
' try another handler. Cases share the form-level scratch variables string1–string9 and
' long1–long7, so no value survives from one verb to the next. Option Compare Text makes every
' Select Case verb match and every InStr search case-insensitive, so "READ" and "read" choose the
' same branch.
Option Compare Text

Imports System
Imports System.IO

Imports Microsoft.VisualBasic

Imports Microsoft.VisualBasic.FileIO

Imports System.Diagnostics

Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Imports System.Runtime.InteropServices

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Fire
    Inherits System.Windows.Forms.Form

#Region " Windows 32 API "

#End Region

#Region " Objects "


#End Region

    ''' <summary>
    ''' Refreshes the debug view from global state: error fields, the current verb and position,
    ''' every seek entry with nonzero Level, and every data-stack slot that holds an object.
    ''' </summary>
    Private Sub FillObjList()

        txtErrNumX.Text = GlobalReporter
        txtErrTextX.Text = GlobalTexter
        txtErrDescX.Text = GlobalDescriber

        txtVerbX.Text = Verb
        txtPosX.Text = Position

        listSeekX.View = View.Details
        listSeekX.Items.Clear()
        Dim s As Integer
        Dim it As ListViewItem
        If RecordCountC > 0 Then
            For s = FirstC To LastC
                If ObjectsC(s).Level <> 0 Then
                    ' The item text is the ObjectsC index itself, which listSeekX_Click later
                    ' converts back to look up the entry.
                    it = listSeekX.Items.Add(VB6.Format(s))
                    it.SubItems.Add(ObjectsC(s).Verb)
                    it = Nothing
                End If
            Next
        End If

        listStackX.Items.Clear()
        listStackX.View = View.Details
        If DataStack.Count > 0 Then
            For s = DataStack.First To DataStack.Last
                If DataStack.IsObjectM(s) Then
                    it = listStackX.Items.Add(VB6.Format(s))
                    it.SubItems.Add(DataStack.ObjectM(s))
                    it = Nothing
                End If
            Next
        End If


        ' Redraw is switched on before RefreshItems so both pool trees repaint with nodes added by
        ' the xmethods and xvalues verbs.
        methPool.Redraw = True
        methPool.RefreshItems()
        valPool.Redraw = True
        valPool.RefreshItems()


    End Sub

    Private Sub listSeekX_BeforeLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs) Handles listSeekX.BeforeLabelEdit
        ' Cancelling label edits keeps each item's text equal to its index, which the click
        ' handler depends on.
        eventArgs.CancelEdit = True
    End Sub

    Private Sub listSeekX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles listSeekX.Click
        txtCallX.Focus()
        If Len(listSeekX.FocusedItem.Text) > 0 Then
            txtCallX.SelectionLength = 0
            ' The focused item's text is used as the ObjectsC index; the verb text is shown and
            ' the caret is placed at that entry's stored Position.
            txtCallX.Text = ObjectsC(listSeekX.FocusedItem.Text).Verb
            txtCallX.SelectionStart = ObjectsC(listSeekX.FocusedItem.Text).Position
            txtCallX.ScrollToCaret()
        End If
    End Sub

    Private Sub listStackX_BeforeLabelEdit(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LabelEditEventArgs) Handles listStackX.BeforeLabelEdit
        eventArgs.CancelEdit = True
    End Sub


    ''' <summary>
    ''' Must run before TimeBase, which measures from this baseline; the accumulated total restarts
    ''' at zero.
    ''' </summary>
    Public Sub TimeRebase()
        TimeBaseline = timeGetTime() And TimeMask
        TimeAbs = 0&
    End Sub

    ''' <summary>
    ''' Adds the ticks since the previous call to TimeAbs and moves the baseline forward, so the
    ''' return value is the total since TimeRebase.
    ''' </summary>
    Public Function TimeBase() As Long
        Dim TimeNew As Long = timeGetTime() And TimeMask
        ' A reading below the baseline is taken as a wrap of the masked counter at 2147483648.
        ' Example: baseline 2147483000 and new reading 352 adds 2147483648 + 352 − 2147483000 =
        ' 1000.
        If (TimeNew < TimeBaseline) Then
            TimeAbs = TimeAbs + (2147483648 + TimeNew) - TimeBaseline
            TimeBaseline = TimeNew
        Else
            TimeAbs = TimeAbs + (TimeNew - TimeBaseline)
            TimeBaseline = TimeNew
        End If
        TimeBase = TimeAbs
    End Function

    ''' <summary>
    ''' Returns True once the verb matches a case. Only Case Else sets False. If an error is not
    ''' resumed, the result stays True because it was set before the Select.
    ''' </summary>
    Private Function SupProc(ByVal baseitem As String) As Boolean
        SupProc = True 'Process handled

        On Error GoTo problem

        Select Case baseitem

            Case "read"
                string1 = PopObject()
                string2 = ""
                ' Errors are ignored only around the read, so a missing or unreadable file pushes
                ' an empty string instead of reaching the handler.
                On Error Resume Next
                string2 = FileIO.FileSystem.ReadAllText(string1, Ansi())
                On Error GoTo problem
                PushObject(string2)

            Case "write"
                ' The path is on top of the stack and the text is below it. write overwrites the
                ' file, and append below differs only in its append flag.
                string2 = PopObject()
                string1 = PopObject()
                FileIO.FileSystem.WriteAllText(string2, string1, False, Ansi())

            Case "append"
                string2 = PopObject()
                string1 = PopObject()
                FileIO.FileSystem.WriteAllText(string2, string1, True, Ansi())


            Case "xmethods"
                '1"_Verb|_Type|_EditVer|_Name|_Action |_Description||_Compile|_Pcode|"
                'value self $sname|border|root
                string9 = PopObject()
                ' The operands are popped in reverse of how they were pushed: node key, parent
                ' index, then the eight fields from _Pcode down to _Verb.
                long2 = PopLong()
                string8 = PopObject()
                string7 = PopObject()
                string6 = PopObject()
                string5 = PopObject()
                string4 = PopObject()
                string3 = PopObject()
                string2 = PopObject()
                string1 = PopObject()

                methPool.AddItem(string9)
                long1 = methPool.NewIndex

                ' An empty _Verb leaves the new node's fields unset, but it is still unsorted and
                ' attached to its parent below.
                If Len(string1) = 0 Then
                    'no label
                Else
                    methPool.Node(long1).Values._Item("_Verb").Value = string1
                    methPool.Node(long1).Values._Item("_Type").Value = string2
                    methPool.Node(long1).Values._Item("_EditVer").Value = string3
                    methPool.Node(long1).Values._Item("_Name").Value = string4
                    methPool.Node(long1).Values._Item("_Action").Value = string5
                    methPool.Node(long1).Values._Item("_Description").Value = string6
                    methPool.Node(long1).Values._Item("_Compile").Value = string7
                    methPool.Node(long1).Values._Item("_Pcode").Value = string8
                End If
                methPool.Node(long1).Sorted = 0 'false
                ' The parent is found by the popped index into the same pool.
                methPool.Node(long1).Parent = methPool.Node(long2)

            Case "xvalues"
                '1"_Name|_Value|_Description|_Configure|_Writable|"
                'value self $sname|border|root
                string9 = PopObject()
                ' Same layout as xmethods with five fields: node key, parent index, then _Writable
                ' down to _Name.
                long2 = PopLong()
                string5 = PopObject()
                string4 = PopObject()
                string3 = PopObject()
                string2 = PopObject()
                string1 = PopObject()

                valPool.AddItem(string9)
                long1 = valPool.NewIndex

                If Len(string1) = 0 Then
                    'no label
                Else
                    valPool.Node(long1).Values._Item("_Name").Value = string1
                    valPool.Node(long1).Values._Item("_Value").Value = string2
                    valPool.Node(long1).Values._Item("_Description").Value = string3
                    valPool.Node(long1).Values._Item("_Configure").Value = string4
                    valPool.Node(long1).Values._Item("_Writable").Value = string5
                End If
                valPool.Node(long1).Sorted = 0 'false
                valPool.Node(long1).Parent = valPool.Node(long2)

            Case "xval"
                ValuesIn(PopObject())
            Case "xmeth"
                MethodsIn(PopObject())
            Case "fields"
                ' Pops a name prefix, a "|"-separated name list and a "|"-separated value list. A
                ' "|" is appended to each list so its last entry is also terminated.
                string8 = PopObject()
                string7 = PopObject() & "|"
                string6 = PopObject() & "|"
                long1 = 1
                long2 = 1
                ' Each name becomes SetValue(prefix & name, value). Once values run out, the rest
                ' get "". Example: prefix "p.", names "a|b|c", values "1|2" gives p.a=1, p.b=2 and
                ' p.c="" (the third InStr from position 5 finds nothing, so long2 becomes 0).
                Do
                    long4 = InStr(long1, string7, "|")
                    If long4 = 0 Then Exit Do
                    string3 = string8 & Mid$(string7, long1, long4 - long1)
                    long1 = long4 + 1
                    ' long2 = 0 marks the values as used up. It also keeps InStr from being called
                    ' with a start of 0, which it rejects.
                    If long2 = 0 Then
                        SetValue(string3, "")
                    Else
                        long3 = InStr(long2, string6, "|")
                        If long3 = 0 Then
                            SetValue(string3, "")
                            long2 = 0
                        Else
                            SetValue(string3, Mid$(string6, long2, long3 - long2))
                            long2 = long3 + 1
                        End If
                    End If
                Loop

            ' Pops an argument count, then a name. The name is looked up with Flexer, first under
            ' the "here" value and then under ActBin.
            Case "flex"
                string3 = GetValue("here")
                long1 = PopLong()

                string6 = PopObject()
                string7 = Flexer(string3 & string6)
                If Len(string7) > 0 Then
                    ' On a match, FlexGo gets the prefixed result and "true" wrapped in CRLFs.
                    FlexGo(string3 & string7, vbCrLf & "true" & vbCrLf)
                Else
                    If Len(ActBin) > 0 Then
                        string7 = Flexer(actbin & string6)
                        If Len(string7) > 0 Then
                            FlexGo(actbin & string7, vbCrLf & "true" & vbCrLf)
                        Else
                            ' With no match, the counted arguments are discarded and False is
                            ' pushed, so the stack stays balanced for the caller.
                            For long2 = 1 To long1
                                PopObject()
                            Next
                            PushLogical(False)
                        End If
                    Else
                        For long2 = 1 To long1
                            PopObject()
                        Next
                        PushLogical(False)

                    End If
                End If


            Case "values"
                string7 = PopObject()
                ' Both numbers become Booleans, with any nonzero value as True, before the four
                ' operands go to ValueEnum.
                long7 = PopLong()
                long6 = PopLong()
                string6 = PopObject()
                ValueEnum(string6, long6 <> 0, long7 <> 0, string7)


            Case "call"
                string6 = PopObject()
                If Len(string6) > 0 Then

                    ' A script method named "_" & name comes first. PushCurrent saves the running
                    ' verb, and execution then continues in the method's text from position 1.
                    long1 = GetMethod("_" & string6)
                    If long1 > 0 Then
                        string3 = MethodText(long1)
                        PushCurrent()
                        Verb = string3
                        Position = 1
                    Else

                        ' Without such a method, the same here/ActBin lookup as flex is tried,
                        ' with an empty second FlexGo argument. Nothing is popped or pushed when
                        ' both lookups fail.
                        string3 = GetValue("here")
                        string7 = Flexer(string3 & string6)
                        If Len(string7) > 0 Then
                            FlexGo(string3 & string7, "")
                        Else
                            If Len(ActBin) > 0 Then
                                string7 = Flexer(actbin & string6)
                                If Len(string7) > 0 Then
                                    FlexGo(actbin & string7, "")
                                End If
                            End If
                        End If
                    End If

                Else
                    'no terminating arguments
                End If


            ' Like call, but it discards one stacked argument when the name is empty or no lookup
            ' succeeds.
            Case "call1"
                string6 = PopObject()
                If Len(string6) > 0 Then

                    long1 = GetMethod("_" & string6)
                    If long1 > 0 Then
                        string3 = MethodText(long1)
                        PushCurrent()
                        Verb = string3
                        Position = 1
                    Else

                        string3 = GetValue("here")
                        string7 = Flexer(string3 & string6)
                        If Len(string7) > 0 Then
                            FlexGo(string3 & string7, "")
                        Else
                            If Len(ActBin) > 0 Then
                                string7 = Flexer(actbin & string6)
                                If Len(string7) > 0 Then
                                    FlexGo(actbin & string7, "")
                                Else
                                    PopObject()
                                End If
                            Else
                                PopObject()
                            End If
                        End If
                    End If

                Else
                    'no terminating arguments
                    PopObject()
                End If

            ' Like call1, but two stacked arguments are discarded on failure or an empty name.
            Case "call2"
                string6 = PopObject()
                If Len(string6) > 0 Then

                    long1 = GetMethod("_" & string6)
                    If long1 > 0 Then
                        string3 = MethodText(long1)
                        PushCurrent()
                        Verb = string3
                        Position = 1
                    Else

                        string3 = GetValue("here")
                        string7 = Flexer(string3 & string6)
                        If Len(string7) > 0 Then
                            FlexGo(string3 & string7, "")
                        Else
                            If Len(ActBin) > 0 Then
                                string7 = Flexer(actbin & string6)
                                If Len(string7) > 0 Then
                                    FlexGo(actbin & string7, "")
                                Else
                                    PopObject()
                                    PopObject()
                                End If
                            Else
                                PopObject()
                                PopObject()
                            End If
                        End If
                    End If

                Else
                    'no terminating arguments
                    PopObject()
                    PopObject()
                End If

            Case "ofhere"
                ' Pushes the popped text prefixed with the "here" value.
                PushObject(GetValue("here") & PopObject())
            Case "filer"
                string3 = GetValue("here")
                ' Pops a second argument for FlexExt first, then the name, and tries the here
                ' prefix before ActBin.
                string4 = PopObject()
                string6 = PopObject()
                string7 = FlexExt(string3 & string6, string4)
                If Len(string7) > 0 Then
                    PushObject(string3 & string7)
                Else
                    If Len(ActBin) > 0 Then
                        string7 = FlexExt(actbin & string6, string4)
                        If Len(string7) > 0 Then
                            PushObject(actbin & string7)
                        End If
                    End If
                End If
                ' On success the full path is pushed and then True; on failure only False is
                ' pushed. string7 holds the last lookup's result, so this test reflects whichever
                ' one ran.
                PushLogical(Len(string7) > 0)


            Case Else
                SupProc = False
        End Select

        On Error GoTo 0
        Exit Function


problem:
        ' The error is tagged "Source/Proc Support/verb"; execution resumes at the next statement
        ' only when GlobalError returns True.
        If GlobalError(Err.Number, Err.Source & "/" & "Proc Support" & "/" & baseitem, Err.Description) Then Resume Next

    End Function


    ''' <summary>
    ''' Works on the stack selected by CurrentStack. Stackr holds the stacks under the key
    ''' Stker(id), and Stackt(id) reaches the stack for an id.
    ''' </summary>
    Private Function SupStack(ByVal verbsuf As String) As Boolean
        Dim int1 As Integer
        SupStack = True 'Process handled

        On Error GoTo problem

        Select Case verbsuf
            Case "Count"
                PushObject(Stackt(CurrentStack).Count)
            Case "End"
                ' Removes the current stack's entry but leaves CurrentStack unchanged, so Set or
                ' Start must run before that stack is used again.
                Stackr.Remove(Stker(CurrentStack))
            Case "@Index"
                PushObject(Stackt(CurrentStack).Idx(PopLong()))
            Case "Index"
                Stackt(CurrentStack).Index(PopLong())
            Case "Pop"
                PushObject(Stackt(CurrentStack).Pop)
            Case "Push"
                Stackt(CurrentStack).Push(PopObject())
            Case "Reset"
                Stackt(CurrentStack).Clear()
            Case "Roll"
                ' The first pop is Roll's first argument and the second pop its second. Popping
                ' into int1 first fixes that order.
                int1 = PopLong()
                Stackt(CurrentStack).Roll(int1, PopLong())
            Case "Set"
                CurrentStack = PopLong()
            Case "Start"
                ' Each new stack gets the next number from SockCounter, becomes current, and its
                ' id is pushed so a script can return to it with Set.
                CurrentStack = SockCounter + 1
                SockCounter = CurrentStack
                Stackr.Add(New Stacker, Stker(CurrentStack), Nothing, Nothing)
                PushObject(CurrentStack)
            Case Else
                SupStack = False 'Process NOT handled
        End Select

        On Error GoTo 0
        Exit Function

problem:
        If GlobalError(Err.Number, Err.Source & "/" & "Stack Support" & "/" & verbsuf, Err.Description) Then Resume Next

    End Function

    ''' <summary>
    ''' Returns one line per matching path, each wrapped in quotes with embedded quotes doubled.
    ''' Sorting uses EndNumForward for "EndNum", TxReverse for "Reverse", and TxLinear for anything
    ''' else.
    ''' </summary>
    Function FileList(ByVal flister As String, ByVal ordering As String) As Object
        'Returns a list of files with path of the given mask, sorted by scheme
        'with quotes characters in file name doubled and crlf line ends
        ' at the end to be parsed by Sk8Vector disassembly
        'if a directory handle is not given, the current directory is expected
        'in all cases the path returned is exact - no other specification
        ' is required to load the file
        Dim it As String
        Dim [long] As Long
        Dim string1 As String
        Dim list1(0 To 0) As String
        list1(0) = ""
        ' list2 starts as a one-element array holding "". If the directory is missing or the mask
        ' is empty, the result is a single line of two quotes. A search that finds no files gives
        ' an empty string instead.
        Dim list2() As String = list1
        Dim strlister As String = ""
        ' Everything up to the last "\" is the directory and the rest is the file mask. With no
        ' "\", the current directory is used.
        [long] = flister.LastIndexOf("\")
        If [long] < 0 Then
            'no path
        Else
            strlister = Strings.Left(flister, [long] + 1)
        End If

        ' A mask with no "\" is searched in the process's current directory.
        If Len(strlister) = 0 Then strlister = System.IO.Directory.GetCurrentDirectory()

        If My.Computer.FileSystem.DirectoryExists(strlister) Then
            ' The text after the last separator is the mask. A value ending in "\" gives an empty
            ' mask, so no search is made.
            string1 = My.Computer.FileSystem.GetName(flister)
            If Len(string1) > 0 Then
                list2 = My.Computer.FileSystem.GetFiles(strlister, FileIO.SearchOption.SearchTopLevelOnly, string1).ToArray
                If list2.Length > 0 Then

                    ' Option Compare Text makes the ordering names match without regard to case.
                    Select Case ordering

                        Case "EndNum"
                            EndNumSort = New EndNumForward
                            System.Array.Sort(list2, EndNumSort)
                            TxRsort = Nothing
                        Case "Reverse"
                            TxRsort = New TxReverse
                            System.Array.Sort(list2, TxRsort)
                            TxRsort = Nothing
                        Case Else
                            TxSort = New TxLinear
                            System.Array.Sort(list2, TxSort)
                            TxSort = Nothing

                    End Select

                End If
            End If
        End If

        it = ""
        For [long] = 0 To list2.Length - 1
            ' Example: C:\a"b.txt becomes "C:\a""b.txt" followed by CRLF.
            it = it & """" & Replace(list2([long]), """", """""") & """" & vbCrLf
        Next

        FileList = it

    End Function


End Class
