' Runs a stack-based verb language one character at a time: Interpret reads the program held in
' Verb from Position and lets each punctuation character push, pop, assign or open a block.
' Anything else is looked up as a method or library verb, and dotted names go through BaseVerbs.
' Skip mode (XitFlag with XitLevel) lets look blocks and braces pass over text while still
' consuming it. The Look fields carry state from "<" through "|" to ">". Option Compare Text makes
' every string comparison here ignore case, including anchor matching and the root names in
' BaseVerbs.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Partial Public Class Fire
	Inherits System.Windows.Forms.Form
    '€€ Interpret
	
	Private Sub Interpret()
		
		
		' Interpreting is cleared only on a clean finish further down, so it stays True after
		' InterpretError or when GlobalError declines to resume.
		Interpreting = True
		InterpretError = False
		methPool.Redraw = False
		valPool.Redraw = False
		
		' A runtime error jumps to L6, where GlobalError decides whether execution resumes at the
		' statement after the failing one.
		On Error GoTo L6
		
		'Bare-bones interpreter
		InterpretCycle = True
		XitFlag = False 'Recount blocks from zero at start of each Interpret
		CatFlag = False 'Turn off concatenate mode
		' Each case moves Position itself, usually to the EndPos left by the Next... helper it
		' called; once a verb is exhausted, PullUnlocked decides whether the outer loop carries on
		' with whatever Verb then holds.
		Do While Len(Verb) > 0 'Process verbs until exhausted
			Do While Position <= Len(Verb) 'Translate verb until end
				' Guards Mid against a start below 1, which would raise an error.
				If Position < 1 Then Position = 1
				token = Mid(Verb, Position, 1)
				' An empty read is treated as a space.
				If Len(token) = 0 Then token = " "
                Select Case Asc(token)
                    ' Characters at or below the NORMAL_PRIORITY_CLASS constant act as separators
                    ' and are only stepped over.
                    Case Is <= NORMAL_PRIORITY_CLASS
                        Position += 1
                    Case 33 '! Assign value
                        substr = NextValue() 'Anchor the main substr on assigning name
                        If XitFlag Then 'XitFlag, pass
                            Position = EndPos
                        Else
                            ' With no name after "!", the name is popped first and the value
                            ' second, so "5" under "x" assigns 5 to x.
                            If IsDBNull(substr) Then
                                substr = PopObject()
                            Else
                                If Len(substr) > 0 Then 'Null string implies Pop
                                Else
                                    substr = PopObject()
                                End If
                            End If
                            SetValue(substr, PopObject())
                            Position = EndPos
                        End If
                    Case 34 '"    "
                        ' In skip mode quoted text is still consumed whole, so brackets, braces or
                        ' bars inside a string never change XitLevel or end the skip.
                        If XitFlag Then
                            NextString("""")
                        Else
                            ' CatFlag is set by a comma directly before a quote; both branches
                            ' push the string, and this one also clears the flag.
                            If CatFlag Then
                                PushObject(NextString(""""))
                                CatFlag = False 'Reset concatenate after use
                            Else
                                PushObject(NextString(""""))
                            End If
                        End If
                    ' The following term is consumed and discarded, and nothing is pushed, whether
                    ' or not skipping.
                    Case 37 '%
                        NextTerm()
                        Position = EndPos
                    Case 38 '&
                        substr = NextValue() 'Anchor on the variable value, not the name
                        If XitFlag Then
                        Else
                            ' PureInteger receives the value with "&" put in front of it.
                            PushObject(PureInteger("&" & substr))
                        End If
                        Position = EndPos
                    Case 39 ''
                        If XitFlag Then
                            NextString("'")
                        Else
                            PushObject(NextString("'"))
                        End If
                    Case 40 '(
                        If XitFlag Then
                            NextString(")")
                        Else
                            ' The text up to ")" is pushed as one literal, for example "(a b)"
                            ' pushes "a b".
                            substr = NextString(")")
                            PushObject(substr)
                        End If
                    Case 41 ')
                        If XitFlag Then
                            NextString("(")
                        Else
                            ' A closing paren reads up to the next "(" and calls that text with
                            ' PushCall(...,1); if the text is empty, the call comes from a number
                            ' popped by PopLong through PushPullCall.
                            substr = NextString("(")
                            If IsDBNull(substr) Then
                                PushPullCall(PopLong())
                            Else
                                If Len(substr) > 0 Then
                                    PushCall(substr, 1)
                                Else
                                    PushPullCall(PopLong())
                                End If
                            End If
                        End If
                    Case 42 '*
                        ' "*" is one character wide; it moves the top of the call data onto the
                        ' object stack.
                        EndPos = Position + 1
                        If XitFlag Then
                        Else
                            PushObject(PopCallData())
                        End If
                        Position = EndPos
                    Case 46, 48 To 57
                         'Numeric  . 0 to 9
                        substr = NextToken() 'Anchor on parsed token
                        Position = EndPos 'End following Next procedure
                        If XitFlag Then
                        Else
                            ' A 0x prefix is converted through HexTranslate and formatted back to
                            ' a decimal string before the push.
                            If VB.Left(substr, 2) = "0x" Or VB.Left(substr, 2) = "0X" Then
                                substr = VB6.Format(HexTranslate(Mid(substr, 3)))
                            End If
                            PushObject(substr)
                        End If
                    Case 43 '+
                        substr = NextToken() 'Anchor on parsed token
                        Position = EndPos 'End following Next procedure
                        If XitFlag Then
                        Else
                            If Len(substr) = 1 Then
                                ' A lone "+" pops the top value, converts it through GlobalNumeric
                                ' to Decimal and pushes it plus one.
                                PushObject(CDec(GlobalNumeric(PopObject())) + 1)
                            Else
                                ' "+5" pushes "5" without the sign, while "+name" is treated as a
                                ' variable increment.
                                If IsNumeric(Mid(substr, 2)) Then
                                    PushObject(Mid(substr, 2))
                                Else 'calculate expression for assignment
                                    substr = Mid(substr, 2)
                                    ' "+:name" only stores the new value, whereas "+name" also
                                    ' pushes it; with count at 3, both set count to "4" and only
                                    ' the second pushes "4".
                                    If VB.Left(substr, 1) = ":" Then
                                        substr = Mid(substr, 2)
                                        tempar = CDbl(GetValue(substr)) + 1
                                        SetValue(substr, CStr(tempar))
                                    Else 'reassign to Current Data Stack
                                        tempar = CDbl(GetValue(substr)) + 1
                                        SetValue(substr, CStr(tempar))
                                        PushObject(CStr(tempar))
                                    End If
                                End If
                            End If
                        End If
                    Case 44 ',
                        EndPos = Position + 1
                        ' A comma just before a quote pushes nothing itself; it arms CatFlag and
                        ' leaves Position on the quote for the next pass.
                        If EndPos <= Len(Verb) Then
                            If Mid(Verb, EndPos, 1) = """" Then
                                If XitFlag Then
                                Else
                                    CatFlag = True 'On the following Next procedure
                                End If
                            Else
                                ' Scans forward to the next comma or to the end; for ",abc,def"
                                ' the first comma pushes "abc" and stops on the second, which
                                ' pushes "def".
                                Do 'If first char of next term is a comma then Push null term
                                    If Mid(Verb, EndPos, 1) = "," Then
                                        Exit Do
                                    End If
                                    EndPos = EndPos + 1
                                Loop While EndPos <= Len(Verb)
                                If XitFlag Then
                                Else
                                    If EndPos > Position + 1 Then
                                        PushObject(Mid(Verb, Position + 1, EndPos - Position - 1))
                                    Else
                                        ' Two adjacent commas, or a trailing comma, push an empty
                                        ' string.
                                        PushObject("")
                                    End If
                                End If
                            End If
                        Else
                            If XitFlag Then
                            Else
                                PushObject("")
                            End If
                        End If
                        Position = EndPos
                    Case 45, 150
                        substr = NextToken() 'Anchor on parsed token
                        Position = EndPos 'End following Next procedure
                        If XitFlag Then
                        Else
                            If Len(substr) = 1 Then
                                ' A lone minus (or en dash) pops the top value and pushes it less
                                ' one.
                                PushObject(CDec(GlobalNumeric(PopObject())) - 1)
                            Else
                                ' An en dash prefix is normalised to "-" so both spellings parse
                                ' alike.
                                If VB.Left(substr, 1) = Chr(150) Then substr = "-" & Mid(substr, 2)
                                If IsNumeric(Mid(substr, 2)) Then
                                    ' Unlike "+", a numeric literal keeps its sign, so "-5" pushes
                                    ' "-5".
                                    PushObject(substr)
                                Else 'calculate expression for assignment
                                    substr = Mid(substr, 2)
                                    ' As with "+", the ":" form decrements the variable without
                                    ' pushing the result.
                                    If VB.Left(substr, 1) = ":" Then
                                        substr = Mid(substr, 2)
                                        tempar = GetValue(substr) - 1
                                        SetValue(substr, CStr(tempar))
                                    Else 'reassign to Current Data Stack
                                        tempar = GetValue(substr) - 1
                                        SetValue(substr, CStr(tempar))
                                        PushObject(CStr(tempar))
                                    End If
                                End If
                            End If
                        End If
                    Case 47 '/
                        substr = NextValue()
                        If XitFlag Then
                        Else
                            PushObject(substr)
                        End If
                        Position = EndPos
                    Case 60, 91 '< [
                        If XitFlag Then
                            ' A nested look opened while skipping only deepens XitLevel, so its
                            ' own closer does not end the outer skip.
                            XitLevel += 1
                        Else
                            ' The current look state is saved as a call text made of the anchor
                            ' quoted with doubled quotes, three Logic flags and "relook", so an
                            ' enclosing look can be restored later.
                            PushCall("""" & Replace(LookAnchor, """", """""") & """ " & Logic(LookTriggered) & " " & Logic(LookThru) & " " & Logic(LookInline) & " relook", 1)
                            LookInline = False
                            ' The anchor is the value on top of the stack when "<" is read; the
                            ' "|" alternatives are compared against it.
                            LookAnchor = PopObject()
                            LookCount = 0
                            LookThru = False
                            ' A "^" before "<" turns this block into a tally, where each "|" label
                            ' is counted and pushed instead of being matched.
                            LookTally = LookSkip
                            LookSkip = False
                            ' The block starts in skip mode at level 1 until some "|" qualifies.
                            XitFlag = True
                            XitLevel = 1
                            LookTriggered = False
                        End If
                        Position += 1
                    Case 59 '; revert and conditionally assign
                        substr = NextToken()
                        Position = EndPos
                        If XitFlag Then
                        Else
                            ' A lone ";" pops the name; ";name" drops its ";".
                            If Len(substr) = 1 Then substr = PopObject() Else substr = Mid(substr, 2)
                            ' The flag is popped after the name; on True the value beneath it is
                            ' assigned, and on False nothing more is popped and the variable's
                            ' current value is pushed.
                            If PopLogic() Then
                                SetValue(substr, PopObject())
                            Else
                                PushObject(GetValue(substr)) 'reinstate previous
                            End If
                        End If
                    Case 61 '= decrement and leave expression
                        substr = NextToken() 'get contiguous alphabetics
                        Position = EndPos
                        If XitFlag Then
                        Else
                            ' The "=" is dropped to leave the variable name.
                            substr = Mid(substr, 2)
                            tempar = GetValue(substr) - 1
                            SetValue(substr, CStr(tempar))
                            ' For example a variable at "1" becomes "0" and pushes False, while
                            ' "0" becomes "-1" and pushes True, which suits countdown loops.
                            PushLogical(tempar < 0)
                        End If
                    Case 62, 93 '>]
                        ' Only the closer that brings XitLevel to zero ends the skip; inner
                        ' closers just unwind.
                        If XitFlag Then
                            XitLevel -= 1
                            If XitLevel <= 0 Then
                                XitFlag = False
                            End If
                        End If
                        Position += 1
                        ' When the block is left at the outer level, whether or not a branch ran,
                        ' it pushes LookCount in tally mode and LookTriggered otherwise.
                        If XitFlag Then
                        Else
                            If LookTally Then
                                PushObject(LookCount)
                                LookTally = False
                            Else
                                PushLogical(LookTriggered)
                            End If
                            SwapCurrent()
                            LookSkip = False
                        End If
                    Case 63 ' ?
                        If XitFlag Then
                            Position += 1
                        Else
                            ' A True flag hands control to XitExiting without advancing Position
                            ' here; a False flag just steps past "?".
                            If PopLogic() Then
                                XitExiting()
                            Else
                                Position += 1
                            End If
                        End If
                    Case 64 '@
                        If XitFlag Then
                            NextString("@")
                        Else
                            token = NextString("@")
                            ' The running verb is saved with PushCurrent before Verb is replaced
                            ' by the file text.
                            PushCurrent()
                            FileProc = token
                            If Len(FileProc) > 0 Then
                                ' A "#" prefix loads nothing, leaving Verb empty, and a ">" prefix
                                ' is resolved against Repository, so ">lib.txt" reads Repository &
                                ' "lib.txt".
                                Select Case VB.Left(FileProc, 1)
                                    Case "#"
                                        FileProc = ""
                                    Case ">"
                                        FileProc = Repository & VB.Right(FileProc, Len(FileProc) - 1)
                                End Select
                            Else
                                ' With no name between the @ signs, the file name is popped from
                                ' the stack.
                                FileProc = PopObject()
                            End If
                            Verb = ""
                            Position = 1

                            ' A failed read leaves Verb empty, so the inner loop ends at once and
                            ' control passes to PullUnlocked; normal error handling is restored
                            ' straight after the read.
                            On Error Resume Next

                            ' The file is read in the ANSI code page that Asc uses, so its curly
                            ' quotes and en dashes reach their cases.
                            If Len(FileProc) > 0 Then Verb = Microsoft.VisualBasic.FileIO.FileSystem.ReadAllText(FileProc, Ansi())
                            On Error GoTo L6

                        End If
                    Case 94 '^
                        If XitFlag Then
                        Else
                            ' "^" and "~" clear each other; "^" both requests a tally on the next
                            ' "<" and stops "|" labels from matching the anchor.
                            LookSkip = True
                            LookThru = False
                        End If
                        Position += 1
                    Case 95 ' _
                        substr = NextValue() 'value key
                        If XitFlag Then
                        Else
                            ' As with "!", a missing key is taken from the stack, and the
                            ' looked-up value is pushed.
                            If IsDBNull(substr) Then
                                PushObject(GetValue(PopObject()))
                            Else
                                If Len(substr) > 0 Then
                                    PushObject(GetValue(substr))
                                Else
                                    PushObject(GetValue(PopObject()))
                                End If
                            End If
                        End If
                        Position = EndPos
                    Case 123 '{
                        ' Position is advanced first, so XitAnchor points at the first character
                        ' inside the brace.
                        Position += 1
                        If XitFlag Then
                            XitLevel += 1
                        Else
                            ' Braces share XitLevel with look blocks, so skipping counts "{" and
                            ' "<" together.
                            XitLevel = 1 'turn on block transfer at one
                            XitAnchor = Position
                            XitFlag = True
                        End If
                    Case 124 '|
                        substr = NextValue()
                        If XitFlag Then
                            ' A bar at the outermost skipped level ends skipping so that this
                            ' alternative can be tested; deeper bars are passed over.
                            If XitLevel <= 1 Then XitFlag = False 'One level in
                        Else
                        End If
                        If XitFlag Then
                        Else
                            If Not LookTally Then
                                If Len(substr) = 0 Then
                                    If LookInline Then
                                        ' The second bare "|" pops the result of the inline test;
                                        ' a pending "^" blocks it, and "~" forces a match.
                                        LookTriggered = (PopLogic() And Not LookSkip) Or LookThru
                                        'See if substr of PopObject which is logically assigned to variable anchor
                                        '     is a Positive logic response on exit
                                        If Not LookTriggered Then
                                            XitFlag = True
                                            XitLevel = 1
                                        End If
                                        'Clean up and detect logical assignment
                                        LookInline = False
                                    Else
                                        ' A first bare "|" pushes the anchor and arms inline mode,
                                        ' so the expression that follows tests the anchor and the
                                        ' next bare bar reads its result.
                                        PushObject(LookAnchor)
                                        LookInline = True
                                    End If
                                Else
                                    ' A labelled alternative matches when its label equals the
                                    ' anchor, ignoring case, unless "^" is pending, or always
                                    ' after "~"; otherwise its body is skipped.
                                    If LookThru Or (Not LookSkip And substr = LookAnchor) Then
                                        LookTriggered = True
                                    Else
                                        XitFlag = True
                                        XitLevel = 1
                                    End If
                                End If
                            Else
                                ' In tally mode every label is pushed and counted and its body
                                ' skipped, so ">" can push the count.
                                PushObject(substr)
                                LookCount = LookCount + 1
                                XitFlag = True
                                XitLevel = 1
                            End If
                        End If
                        Position = EndPos
                    Case 125 '}
                        Position += 1
                        If XitFlag Then
                            XitLevel -= 1
                            If XitLevel <= 0 Then
                                ' Takes the text between the braces, for example "{ab}" with the
                                ' brace at 1 gives anchor 2, Position 5 and Mid(Verb, 2, 2) =
                                ' "ab", which is then queued as a call.
                                substr = Mid(Verb, XitAnchor, Position - XitAnchor - 1)
                                PushCall(substr, 1)
                                XitFlag = False
                            Else
                            End If
                        Else
                        End If
                    Case 126 '~
                        If XitFlag Then
                        Else
                            ' After "~" every following alternative triggers.
                            LookThru = True
                            LookSkip = False
                        End If
                        Position += 1
                    Case 145 '‘
                        If XitFlag Then
                            ' Curly quotes close on their matching ANSI right quote.
                            NextString(Chr(146))
                        Else
                            PushObject(NextString(Chr(146)))
                        End If
                    Case 147 '“
                        If XitFlag Then
                            NextString(Chr(148))
                        Else
                            PushObject(NextString(Chr(148)))
                        End If
                    Case Else 'scan, parse and pick up token or method
                        substr = NextToken() 'Anchor on parsed token
                        Position = EndPos 'End following Next procedure
                        If XitFlag Then
                        Else
                            Dim Found As Boolean = False
                            Dim methIndex As Integer = GetMethod(substr) 'Do execute methods or chain to distrib
                            If methIndex > 0 Then
                                ' "Mep" and "Base" entries leave Found False, so the name falls
                                ' through to the library lookups below; "Exec" saves the current
                                ' verb and runs the method text from its start.
                                Select Case MethodType(methIndex)
                                    Case "Mep"
                                    Case "Base"
                                    Case "Exec"
                                        PushCurrent()
                                        Verb = MethodText(methIndex)
                                        Position = 1
                                        Found = True
                                    Case Else
                                        Found = True
                                End Select
                            End If
                            If Found Then
                            Else 'Let's see if verb is in distributed library with ending perioded phrase.
                                ' Dotted names split at the first dot into a root and a suffix,
                                ' tried by BaseVerbs and then BaseDistrib.
                                toksplit = InStr(1, substr, ".")
                                If toksplit > 0 Then
                                    verbroot = Mid(substr, 1, toksplit - 1)
                                    verbsuf = Mid(substr, toksplit + 1)
                                    Found = BaseVerbs(verbroot, verbsuf)
                                    If Found Then
                                    Else
                                        Found = BaseDistrib(verbroot, verbsuf)
                                    End If
                                Else
                                    ' Undotted names are tried in a fixed priority order (SupProc,
                                    ' SupBase, the Do hub, then DoBase), and each lookup runs only
                                    ' if the ones before it failed.
                                    If SupProc(substr) Then Found = True
                                    If Found Then
                                    Else
                                        If SupBase(substr) Then Found = True
                                        If Found Then
                                        Else
                                            If DataStack.Hub("Do", substr, "") Then Found = True 'Addresses prefix methods in App.hub
                                            If Found Then
                                            Else
                                                If DoBase(substr) Then Found = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If Found Then
                            Else
                                ' Reached only when every lookup failed.
                                Erring(-11, "Not Interpret", "Could not interpret")
                            End If
                        End If
                End Select
                If Not InterpretCycle Then Exit Do 'InterpretCycle flag is normally turned off at end of Interpret
            Loop
            If Not InterpretCycle Then Exit Do
            ' A True result from PullUnlocked ends interpretation even if more verbs are queued.
            If PullUnlocked() Then Exit Do
        Loop
		
		On Error GoTo 0
		
		' After an error, InterpretCycle stays True and Interpreting stays set.
		If InterpretError Then
			InterpretCycle = True
		Else
			InterpretCycle = False
			Interpreting = False
		End If
		
		Exit Sub

L6:
		' If GlobalError returns False, the sub ends here without clearing the running flags.
		If GlobalError(Err.Number, Err.Source & "/Interpret/" & token, Err.Description) Then
			Resume Next
		End If
		
		
	End Sub
	
	
	'€€ BaseVerbs
	Private Function BaseVerbs(ByVal verbroot As String, ByVal verbsuf As String) As Boolean
		' Routes a dotted verb by its root to one handler and returns that handler's result; an
		' unknown root returns False so the caller can try BaseDistrib.
		BaseVerbs = False
		' Option Compare Text makes root matching ignore case, so "app.x" reaches SupApp.
		Select Case verbroot
			Case "App"
				BaseVerbs = SupApp(verbsuf)
			Case "Data"
				BaseVerbs = SupData(verbsuf)
			Case "File"
				BaseVerbs = SupFilex(verbsuf)
			Case "Mep"
				BaseVerbs = SupMep(verbsuf)
			Case "Pho"
				BaseVerbs = PhotonF.SupPhotoshop(verbsuf)
			Case "Reg"
				BaseVerbs = SupReg(verbsuf)
			Case "Shell"
				BaseVerbs = SupShell(verbsuf)
			Case "Stack"
				BaseVerbs = SupStack(verbsuf)
			Case "System"
				BaseVerbs = SupSystem(verbsuf)
			Case "Time"
				BaseVerbs = SupTime(verbsuf)
			Case "Win"
				BaseVerbs = SupWin(verbsuf)
			Case "Zip"
				BaseVerbs = ActZip(verbsuf)
			Case Else
		End Select
	End Function
	
    '€€ cmdWhereX Click handles
    Private Sub cmdWhereX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWhereX.Click
        ' Puts the caret in the verb box at the offset typed in the position box and scrolls it
        ' into view.
        txtVerbX.Focus()
        txtVerbX.SelectionLength = 0
        If IsNumeric(txtPosX.Text) Then
            ' Option Strict Off lets the numeric text convert implicitly; SelectionStart is a
            ' zero-based character offset.
            txtVerbX.SelectionStart = txtPosX.Text
            txtVerbX.ScrollToCaret()
        End If
    End Sub
	
End Class
