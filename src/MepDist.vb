Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module MepDist
    ' * Here is where "Forms" of Lancer interact in the Event Model.
    ' * This is KEY to getting this program to work the way you want it to. >
    Public MepFrms As Collection

    Public Const MEP_SLOTS As Short = 500
    Public MepForm As Integer
    Public EvInsure As Boolean
    Public Lockd As Locker
    Public MepCounter As Long
    Public Mep As String
    Public Photonic As Long
    Public PhotonF As Photon

    ' Properties of the form
    Public MepFamily As String
    Public MepVerb As String
    Public MepContent As String
    Public MepMode As String

    ' Parent Properties
    Public MepStack As Stacker
    Public MepStkid As Integer
    Public MepPrevious As String
    ' * Function: EvInto
    ' * Purpose: TO actually save the events to be processed in the queue. 
    ' * Pushes the form id, the event string and the additional arguments
    ' * onto the Mep stack...
    Public Function EvInto(ByVal frmer As Integer, ByVal evrun As String, ByVal evadd As String) As Boolean
        ' EvInsure is a busy flag. A caller that arrives here while another push is in progress,
        ' re-entered through DoEvents, pumps messages until the flag clears, so the three pushes
        ' of one event never interleave.
        While EvInsure
            System.Windows.Forms.Application.DoEvents()
        End While
        EvInsure = True
        Lockd.VbClaimer()
        ' Each event goes on the stack as three entries in this order (form id, event string,
        ' arguments), and readers must take them as one triple.
        MepStack.Push(VB6.Format(frmer))
        MepStack.Push(evrun)
        MepStack.Push(evadd)
        Lockd.VbUnclaimer()
        EvInsure = False
        EvInto = True
    End Function

    ' * Function: MepWithEvents()
    ' * Purpose: To allocate the specified event to the "Mep"
    ' * "Mep" is the processing loop that will process the menu options and pass them
    ' * to the Form objects.
    ' *
    ' * If there is a occurence where the event was issued due to fact of pulling
    ' * up the event from another form, use this version (i.e. Open Order from Order Finder)
    Public Sub MepWithEvents(ByVal mepfrm As Integer, ByVal evmepname As String, ByVal evmepverb As String, ByVal prefxed As String)
        ' While ActingValve is set, events are dropped rather than queued.
        If ActingValve Then
            Exit Sub
        End If
        ' The event string joins name and verb with "|^", e.g. "Order" and "Open" give
        ' "Order|^Open". The extra arguments get a trailing space.
        Performer(mepfrm, evmepname & "|^" & evmepverb, prefxed & " ")
    End Sub

    ' * If there is a occurence where the event was issued internally on a singular form, be it
    ' * for doing something in the background, use this version. The Mep handles all
    ' * events basically with this proc.
    Public Sub MepEvents(ByVal mepfrm As Integer, ByVal evmepname As String, ByVal evmepverb As String)
        If ActingValve Then
            Exit Sub
        End If
        Performer(mepfrm, evmepname & "|^" & evmepverb, "")
    End Sub

    ' * Function: Performer
    ' * Purpose: Places the event on the queue of the Mep, retrying until
    ' * it is accepted.
    ' * FORM
    ' ** Name of form that receives EVENT1
    ' * EVENT  
    ' ** (FORM)|^VERB...The gives name of object, and ACTION to process
    ' * ADDL ARGUMENTS
    ' ** The Addtl argument is just a catch all of any addtl information to pass
    ' *  which is not part of the Name or Verb.
    Public Sub Performer(ByVal mepfrm As Integer, ByVal verbstr As String, ByVal Addtl As String)
        Dim vmsg As String

        NamedDoStart()

        ' This retries while EvInto returns False. If NamedDoEvents returns True, it raises error
        ' 9995 with the form and event in the message. If ActingValve is set, it gives up without
        ' raising.
        While Not EvInto(mepfrm, verbstr, Addtl)
            vmsg = "Perf " & mepfrm & "/" & verbstr
            If NamedDoEvents(vmsg) Then
                Err.Raise(9995, "Performer", vmsg)
            End If

            If ActingValve Then
                Exit Sub
            End If
        End While
    End Sub

    Function MepF(ByVal identr As String) As Form

        Select Case identr
            Case "StdLook"
                MepF = New StdVis
            Case "Photon"
                ' The Photon form is also kept in PhotonF, and Photonic records MepForm at the
                ' moment of creation.
                PhotonF = New Photon
                Photonic = MepForm
                MepF = PhotonF
            Case "StdPres"
                MepF = New StdPres
            Case "StdWeb"
                MepF = New StdWeb
            Case Else
                ' Any unrecognized kind returns the shared default Fire instance rather than a new
                ' form.
                MepF = My.Forms.Fire
        End Select

    End Function

End Module
