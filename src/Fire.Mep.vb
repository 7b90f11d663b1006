' Partial code of the main form that runs zip operations off the interpreter's value stack and
' routes "mep" requests to the forms and stored scripts that handle them. A mep request is a
' "family|verb|content" string: MepDecode splits it, MepStyle reads the verb's prefix, and
' MepBaseAct or BaseDistrib either runs a stored context through Running or calls Hub on the
' family's registered form. The shared state is the mepPool tree list and the MepDist record.
' mepPool holds a root at index 0, with family nodes under it and "family|verb" nodes under those;
' MepDist carries the decoded parts and the MepFrms collection keyed "Frm" plus the form number.
' Three timers drive the interpreter: Timer1 resumes execution, Timer2 restarts or exits, and
' Timer3 pumps.
Option Compare Text

Imports System.ComponentModel
Imports TListProLibCtl
Imports BWZipCompress303
Imports System.Threading
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports DAO

Partial Public Class Fire
    Inherits System.Windows.Forms.Form

#Region " Timer Controls "

#End Region

#Region " Zip control "

    ''' <summary>
    ''' Returns False for a verb it does not know, so the caller can try other handlers, and True
    ''' for a zip verb. Arguments come from the value stack and results go back onto it.
    ''' </summary>
    Private Function ActZip(ByRef verbsuf As String) As Boolean
        Dim IsZipVerb As Boolean = True

        ' LastZip is set from zipresult at the end of every call, so any verb except Compress,
        ' Decompress and Info leaves LastZip at 0, "Result" itself included. "Result" must
        ' therefore come straight after the operation it reports on.
        zipresult = 0
        Err.Clear()

        ' When ZipFaulting is True, no handler is installed, and a library error passes to the
        ' caller instead of being recorded in ZipError.
        If Not ZipFaulting Then
            On Error GoTo ZipFault
        End If

        Select Case verbsuf
            Case "Compress"
                ' Popping starts with the last value pushed, so the caller pushes pathname,
                ' srcname, zipname, destname, then opting.
                opting = PopObject()
                destname = PopObject()
                zipname = PopObject()
                srcname = PopObject()
                pathname = PopObject()
                zipresult = MaqZip1.ZipCompress(pathname, srcname, zipname, destname, opting)

            Case "Contents"
                ' The compressed size ends up on top of the stack, with the file count deepest.
                PushStr(MaqZip1.NumberOfFiles)
                PushStr(MaqZip1.TotalUncompressedSize)
                PushStr(MaqZip1.TotalCompressedSize)

            Case "Decompress"
                opting = PopObject()
                destname = PopObject()
                srcname = PopObject()
                zipname = PopObject()
                zipresult = MaqZip1.ZipUncompress(zipname, srcname, destname, opting)

            Case "Error"
                ' Hands back the last recorded error text and resets the slot to "*" after reading
                ' it.
                PushObject(ZipError)
                ZipError = "*"

            Case "Fault"
                ZipFaulting = PopLogic()

            Case "Info"
                zipname = PopObject()
                zipresult = MaqZip1.GetZipInfo(zipname)

            Case "Mode"
                ' 0 cancels, 1 resumes and 2 pauses; any other number does nothing but still
                ' counts as a zip verb.
                Select Case PopShort()
                    Case 0
                        MaqZip1.CancelOperation()
                    Case 1
                        MaqZip1.ResumeExecution()
                    Case 2
                        MaqZip1.PauseExecution()
                End Select

            Case "Result"
                PushStr(LastZip)
            Case "Process"
                MaqZip1.CPUBoost = PopShort()
            Case "Status"
                PushObject(MaqZip1.Status())

            Case Else
                IsZipVerb = False
        End Select

        LastZip = zipresult
        On Error GoTo 0
        Return IsZipVerb

' The handler records the error as text and puts its number in zipresult. Resume Next then
' continues after the failing statement, so the number reaches LastZip through the line that ends
' the normal path.
ZipFault:
        ZipError = VB6.Format(Err.Number) & ", " & Err.Description & " <" & Err.Source & "> ..."
        zipresult = Err.Number
        Resume Next
        Return IsZipVerb
    End Function

#End Region

    ' ================

    Public Function BaseDistrib(ByVal verbroot As String, ByVal verbsuf As String) As Boolean
        Dim Found As Boolean = False

        ' MepFormed goes through NumOf and MepFamTr, so this lookup creates a family node for an
        ' unknown MepDist.Mep and raises its _Axed count.
        Dim hubForm As Object = MepFormed(MepDist.Mep)
        If IsNothing(hubForm) Then
        Else
            MepDist.MepMode = verbroot
            ' MepStyle may replace the mode just set with "Get" or "Set" for a "_" or "!" prefix.
            ' A "^" verb is run as a stored script instead of going to the hub.
            If MepStyle(verbsuf) Then
                MepBaseAct(MepDist.Mep & "|" & MepDist.MepVerb)
                Found = True
            Else
                Found = hubForm.Hub(MepDist.MepMode, MepDist.MepVerb, "")
            End If
        End If

        ' When the family's form does not handle the verb, the current viewer's form gets the
        ' original, unprefixed root and suffix. FormOf falls back to this form when the viewer
        ' number is not in the pool.
        If Found Or (CurrentViewer = 0) Then
        Else
            hubForm = FormOf(CurrentViewer)
            Found = hubForm.Hub(verbroot, verbsuf, "")
        End If

        Return Found
    End Function

    ' ================

#Region " Mep Invoker Pool "

    ' ----------------------------------------------------------------
    ' Pool Management
    ' ----------------------------------------------------------------

    Public Sub MepClose(ByVal mepnum As Long)
        ' PoolM finds the node whose _Number matches. The form is closed and dropped from MepFrms
        ' before the node is removed, and both use the key "Frm" plus the number.
        Dim m As Integer = PoolM(mepnum)
        If m > 0 Then
            MepDist.MepFrms("Frm" & mepnum).Close()
            MepDist.MepFrms.Remove("Frm" & mepnum)
            mepPool.RemoveItem(m)
        End If
    End Sub

    Public Function Hwnd(ByVal frmer As Long)
        ' Throws if no form is registered under that number, because the collection lookup is not
        ' guarded.
        Return MepDist.MepFrms("Frm" & frmer).Handle.ToInt32
    End Function

    ' ----------------------------------------------------------------
    ' Pool Queries
    ' ----------------------------------------------------------------

    Public Function PoolM(ByVal mepnum As Long) As Integer
        Dim n As Integer = 0

        ' Index 0 is the root "Mep" node, so the search covers 1 to ListCount-1, and a list
        ' holding only the root returns 0.
        If mepPool.ListCount > 1 Then
            n = mepPool.FindValue(CStr(mepnum), 0, 1, mepPool.ListCount - 1, "_Number")
        Else
        End If

        Return n
    End Function

    Public Function NumOf(ByVal formck As String) As Long
        Dim indxer As Integer = 0
        Dim numberText As String

        ' MepFamTr creates the family node when it is missing, with no _Number yet. A non-numeric
        ' _Number then falls through to the end and returns the default 0.
        indxer = MepFamTr(formck)

        If indxer > 0 Then
            numberText = CStr(mepPool.Node(indxer).Values.Item("_Number").Value)
            If IsNumeric(numberText) Then
                Return CLng(numberText)
            End If
        Else
            Return 0
        End If
    End Function

    Public Function [NameOf](ByVal formck As Long) As String
        Dim n As Integer = PoolM(formck)
        If n > 0 Then
            Return CStr(mepPool.Node(n).Values.Item("_Fname").Value)
        Else
            Return ""
        End If
    End Function

    Public Function FormOf(ByVal formck As Long) As Form
        Dim n As Integer = PoolM(formck)
        If n > 0 Then
            Return MepDist.MepFrms("Frm" & formck)
        Else
            ' A number not in the pool resolves to this form, so callers get a form to call
            ' instead of Nothing.
            Return Me
        End If
    End Function

    ' ----------------------------------------------------------------
    ' Pool Access
    ' ----------------------------------------------------------------

    Default Public Property Fname(ByVal mepnum As Long) As String
        Get
            Dim n As Integer = PoolM(mepnum)
            Dim outz As String = ""
            If n > 0 Then
                outz = CStr(mepPool.Node(n).Values.Item("_Fname").Value)
            End If
            Return outz
        End Get
        Set(ByVal value As String)
            Dim n As Integer = PoolM(mepnum)
            If n > 0 Then
                mepPool.Node(n).Values.Item("_Fname").Value = value
            End If
        End Set
    End Property

    ' ----------------------------------------------------------------
    ' Meps Management
    ' ----------------------------------------------------------------

    Public Sub NoForms()
        On Error Resume Next
        ' Errors from closing are ignored so every form gets a Close call. Only the form
        ' collection is emptied; mepPool nodes stay.
        For Each frm As Form In MepDist.MepFrms
            frm.Close()
        Next frm
        MepDist.MepFrms.Clear()
        On Error GoTo 0
    End Sub

    Public Sub Inject(ByVal opener As Form)
        Dim famNode As Integer
        Dim m As Object

        m = opener

        ' MepDist.Mep and MepDist.MepForm must be set before this call: the form is keyed by
        ' MepForm, and the family node named by Mep receives the form's name and number.
        MepDist.MepFrms.Add(Key:="Frm" & MepDist.MepForm, Item:=opener)

        famNode = MepFamTr(MepDist.Mep)
        mepPool.Node(famNode).Values.Item("_Fname").Value = MepDist.Mep
        mepPool.Node(famNode).Values.Item("_Number").Value = CStr(MepDist.MepForm)
        mepPool.Node(famNode).Values.Item("_Form").Value = opener.Name

        ' The form is late bound, so it must expose MepStr and MepId, which tell it its family and
        ' number.
        m.MepStr = MepDist.Mep
        m.MepId = MepDist.MepForm
    End Sub

    Public Function MepDecode(ByVal opening As String) As Boolean
        Dim Bef As Integer
        Dim Aft As Integer

        Dim MepIsntMep As Boolean = False

        ' Example: "Calc|_Total| 5 " gives Bef=5 and Aft=12, so family "Calc", raw verb "_Total"
        ' and content "5". MepStyle then sets mode "Get" and verb "Total".
        Bef = InStr(1, opening, "|", CompareMethod.Binary)
        ' A leading "|" (Bef=1) gives family "NULL", and no "|" at all gives "Untitled" with an
        ' empty verb and content.
        If Bef > 1 Then
            MepDist.MepFamily = Mid(opening, 1, Bef - 1)
        ElseIf Bef = 0 Then
            MepDist.MepFamily = "Untitled"
        Else
            MepDist.MepFamily = "NULL"

        End If
        MepDist.MepVerb = ""
        MepDist.MepMode = ""
        MepDist.MepContent = ""

        If Bef > 0 Then
            Aft = InStr(Bef + 1, opening, "|", CompareMethod.Binary)

            ' Aft is searched from Bef+1, so it is either 0 or above Bef. Above 1 therefore means
            ' a second "|" was found; without one, everything after the first "|" is the verb.
            If Aft > 1 Then
                MepDist.MepVerb = Trim(Mid(opening, Bef + 1, Aft - Bef - 1))
                MepDist.MepContent = Trim(Mid(opening, Aft + 1, Len(opening) - Aft))
            Else
                MepDist.MepVerb = Trim(Mid(opening, Bef + 1, Len(opening) - Bef))
                MepDist.MepContent = ""
            End If

            If Len(MepDist.MepVerb) = 0 Then
                MepDist.MepVerb = "Main"
            End If

            MepIsntMep = MepStyle(MepDist.MepVerb)
        End If

        ' The verb is registered after MepStyle, so "_Total" is stored as "Calc|Total", while a
        ' "^" verb keeps its prefix in the key.
        NewMep(MepDist.MepFamily, MepDist.MepVerb, MepDist.MepContent)
        Return MepIsntMep
    End Function

    Public Sub MepBaseAct(ByVal mctor As String)
        Dim Found As Boolean = False

        ' True only for a "^" verb. That verb counts as handled even when MepExecute finds no
        ' stored node, so only the hub path can end in GlobalError.
        If MepDecode(mctor) Then
            MepExecute()
            Found = True
        Else
            Dim hubForm As Object = MepFormed(MepDist.MepFamily)

            If IsNothing(hubForm) Then
            Else
                Found = hubForm.Hub(MepDist.MepMode, MepDist.MepVerb, MepDist.MepContent)
            End If
        End If

        If Found Then
            Exit Sub
        End If

        ' Reached when no form is registered for the family or its Hub returns False. The message
        ' carries the request and the decoded mode and verb.
        GlobalError(-995, mctor & "/No Mep Hub/" & MepDist.MepMode & "/" & MepDist.MepVerb, MepDist.MepContent)
    End Sub

    Public Function MepStyle(ByVal mepst As String) As Boolean
        Dim NotMep As Boolean = False
        ' An empty string falls to Case Else. Without a prefix the verb is kept whole and MepMode
        ' is left as it was.
        Select Case Strings.Left(mepst, 1)
            Case "_"
                MepDist.MepMode = "Get"
                MepDist.MepVerb = Strings.Right(mepst, Len(mepst) - 1)
            Case "!"
                MepDist.MepMode = "Set"
                MepDist.MepVerb = Strings.Right(mepst, Len(mepst) - 1)
            Case "^"
                MepDist.MepVerb = mepst
                NotMep = True
            Case Else
                MepDist.MepVerb = mepst
        End Select
        Return NotMep
    End Function

    Public Sub Shower(ByVal indxs As Long, ByVal shws As Boolean)
        Dim frm As Object = FormOf(indxs)

        If IsNothing(frm) Then
            Exit Sub

        ElseIf frm.MepId = 0 Then
        Else
            frm.Visible = shws
        End If
    End Sub

    Public Sub AllShow(ByVal shws As Boolean)
        Dim frm As Form
        For Each frm In MepDist.MepFrms
            frm.Visible = shws
        Next
    End Sub

    ' ----------------------------------------------------------------
    ' Meps Activation / Deactivation
    ' ----------------------------------------------------------------

    Public Function MepExecute() As Boolean
        Dim meth As Long

        ' The stored _Context runs after the request's content, joined by a space. For example,
        ' content "5" and context "Sum" run "5 Sum".
        meth = GetMep(MepDist.MepFamily & "|" & MepDist.MepVerb)

        If meth > 0 Then
            Running(MepDist.MepContent & " " & MepActs(meth))
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetMep(ByVal meps As String) As Long
        Dim idxer As Long = 0

        If mepPool.ListCount > 1 Then
            idxer = mepPool.FindValue(meps, 0, 1, mepPool.ListCount - 1, "_Mep")
        End If

        Return idxer
    End Function

    Public Sub MepClear(ByVal mepfam As String)
        Dim mepnum As Long
        Dim mepchld As ITListNode

        ' Removes the children one by one and relies on the first remaining child sitting directly
        ' after its parent in list order.
        mepnum = mepPool.FindValue(mepfam, 0, 1, mepPool.ListCount - 1, "_Mep")
        If mepnum > 0 Then
            Do While mepPool.Node(mepnum).ChildrenCount > 0
                mepchld = mepPool.Node(mepnum + 1)
                mepPool.RemoveItem(mepchld.EnumIndex)
            Loop
        Else
        End If

    End Sub

    Public Sub MepRemove(ByVal mepfam As String)
        Dim mepnum As Long

        mepnum = mepPool.FindValue(mepfam, 0, 1, mepPool.ListCount - 1, "_Mep")
        If mepnum > 0 Then
            mepPool.RemoveItem(mepnum)
        Else
        End If
    End Sub

    Public Sub MepEmpty()
        mepPool.Clear()
        If mepPool.ListCount > 0 Then
        Else
            ' Restores the root node that every search skips and that family nodes hang under.
            mepPool.AddItem("Mep")
        End If
    End Sub

    Public Function MepFam(ByVal methnum As Long) As String
        Return mepPool.Node(methnum).Values.Item("_Family").Value
    End Function

    Public Function MepActs(ByVal methnum As Long) As String
        Return mepPool.Node(methnum).Values.Item("_Context").Value
    End Function

    Public Sub MepEvSet(ByVal opening As String)
        If MepDecode(opening) Then
            ' Only "^" verbs are stored. For "Calc|^Go|x", MepDecode's NewMep creates "Calc|^Go"
            ' if missing, and SetMep then sets its context to "x" even when the node already
            ' existed.
            SetMep(MepDist.MepFamily, MepDist.MepVerb, MepDist.MepContent)
        End If
    End Sub

    Public Sub SetMep(ByVal mepfamil As String, ByVal mepname As String, ByVal contex As String)
        Dim meps As String = mepfamil & "|" & mepname
        Dim metd As Long = 0
        If mepPool.ListCount > 1 Then
            metd = mepPool.FindValue(meps, 0, 1, mepPool.ListCount - 1, "_Mep")
        End If
        If metd > 0 Then
            mepPool.Node(metd).Values.Item("_Context").Value = contex
        Else
            NewMep(mepfamil, mepname, contex)
        End If
    End Sub

    Public Function MepFormed(ByVal mepfamr As String) As Form
        Dim mepnum As Long = NumOf(mepfamr)
        Dim mepoutput As Form = Nothing

        If mepnum > 0 Then
            ' Nothing comes back when the family has no registered number, and callers test for
            ' that.
            mepoutput = MepDist.MepFrms("Frm" & mepnum)

        End If
        Return mepoutput
    End Function

    Public Function MepFamTr(ByVal mepfamil As String) As Long
        Dim metd As Long
        Dim mepnum As Long
        metd = mepPool.FindValue(mepfamil, 0, 1, mepPool.ListCount - 1, "_Mep")
        If metd > 0 Then
            mepnum = metd
        Else
            ' A new family is added as a child of the root. Its default context is built from the
            ' current MepDist parts, not from the argument.
            mepPool.Node(0).Add(mepfamil, ENodeRelation.nrChild)

            mepnum = mepPool.NewIndex
            mepPool.Node(mepnum).Values.Item("_Mep").Value = mepfamil
            mepPool.Node(mepnum).Values.Item("_Family").Value = mepfamil
            mepPool.Node(mepnum).Values.Item("_Name").Value = mepfamil
            mepPool.Node(mepnum).Values.Item("_Context").Value = """" & MepDist.MepFamily & "." & MepDist.MepVerb & "." & MepDist.MepContent & """" & " !Mep.Identity"
            mepPool.Node(mepnum).Values.Item("_Axed").Value = CStr(0)
        End If

        Dim acts As Long = 0
        If IsNumeric(mepPool.Node(mepnum).Values.Item("_Axed").Value) Then acts = CLng(mepPool.Node(mepnum).Values.Item("_Axed").Value)
        ' _Axed counts family lookups, so each call through NumOf, MepFormed, Inject or NewMep
        ' adds one.
        acts = acts + 1
        mepPool.Node(mepnum).Values.Item("_Axed").Value = CStr(acts)
        Return mepnum

    End Function

    Public Sub NewMep(ByVal mepfamil As String, ByVal mepname As String, ByVal contex As String)
        Dim meps As String = mepfamil & "|" & mepname
        Dim mepnum, metd As Long
        Dim acts As Long

        mepnum = MepFamTr(mepfamil)

        metd = mepPool.FindValue(meps, 0, 1, mepPool.ListCount - 1, "_Mep")
        If metd > 0 Then
        Else
            ' A verb node hangs under its family node, and its _Mep key is "family|verb", so verbs
            ' of different families do not collide.
            mepPool.Node(mepnum).Add(mepname, ENodeRelation.nrChild)

            metd = mepPool.NewIndex
            mepPool.Node(metd).Values.Item("_Mep").Value = meps
            mepPool.Node(metd).Values.Item("_Family").Value = mepfamil
            mepPool.Node(metd).Values.Item("_Name").Value = mepname
            mepPool.Node(metd).Values.Item("_Context").Value = contex
            mepPool.Node(metd).Values.Item("_Axed").Value = CStr(0)
        End If

        acts = 0
        ' A verb's _Axed is not raised here; it is only rewritten, with a non-numeric value
        ' becoming "0".
        If IsNumeric(mepPool.Node(metd).Values.Item("_Axed").Value) Then acts = CLng(mepPool.Node(metd).Values.Item("_Axed").Value)
        mepPool.Node(metd).Values.Item("_Axed").Value = CStr(acts)
    End Sub

#End Region

    '================

    Private Sub cmdDo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDo.Click

        DrawOff()

        ' DrawOff runs before the text so the run starts from that state; a failed Run is reported
        ' through DispError.
        If Not Run(txtEvent.Text) Then
            DispError()
        End If
    End Sub

    Private Sub cmdDoing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDoing.Click
        ' Shows the running count and current event, then switches to single stepping and
        ' refreshes the object list.
        txtDoing.Text = VB6.Format(CurrentCount) & " " & CurrentEvent & vbNewLine
        SingleStep = True
        If SingleStep Then
            FillObjList()
        End If
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' Exit is deferred: with Restarter emptied, Timer2's next tick after 300 ms sees no
        ' restart text and calls Exiting.
        Timer2.Enabled = False
        NoTimers()
        Restarter = ""
        Timer2.Interval = 300
        Timer2.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so each enable gives a single tick. Resuming goes on with the text at
        ' Position, and with its caller's text once that is used up.
        Timer1.Enabled = False
        ActingValve = False

        Resuming(Verb, Position)
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        Timer3.Enabled = False
        Dim Rst As String
        Rst = Restarter
        Restarter = ""

        ' Restarter holds script text to run from a timer tick rather than inside the current
        ' call; an empty value means exit.
        If Len(Rst) > 0 Then
            If Interpreting Then
                ' Put back for the next tick, which tries again.
                Restarter = Rst
                Timer2.Interval = 500
                Timer2.Enabled = True
            Else
                ' A successful start arms Timer3 after 500 ms to begin pumping.
                If Run(Rst) Then
                    Timer3.Interval = 500
                    Timer3.Enabled = True
                Else
                    DispError()
                End If
            End If
        Else
            Exiting()
        End If
    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        ' One-shot ticks re-armed with ActingPulse let the pump period change between ticks; a
        ' Windows Forms Timer rejects an interval below 1, so ActingPulse must be at least 1.
        CorePumper()
        Timer3.Interval = ActingPulse
        Timer3.Enabled = True
    End Sub

End Class
