Option Strict Off
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as it runs itself: Fire's default instance, shown (so Fire_Load sets the
''' engine up and its timers start the start script and the pump), on one thread with a message
''' loop. Tests reach it through that thread. When a test has closed Fire (Exit), the next use
''' starts a new one, as a new start of the program would.
''' </summary>
Public Module Program

    Private Main As Robot.Fire
    Private Invoker As Control
    Private ReadOnly Starting As New Object

    Public ReadOnly Property Fire As Robot.Fire
        Get
            SyncLock Starting
                If Invoker Is Nothing Then
                    Dim ready As New ManualResetEvent(False)
                    Dim ui As New Thread(Sub()
                                             Invoker = New Control
                                             Invoker.CreateControl()
                                             ready.Set()
                                             Application.Run()
                                         End Sub) With {.IsBackground = True}
                    ui.SetApartmentState(ApartmentState.STA)
                    ui.Start()
                    ready.WaitOne()
                End If
                If Main Is Nothing OrElse Main.IsDisposed Then
                    Robot.Deploy.MethIdx.Clear()
                    Robot.Deploy.ValsIdx.Clear()
                    Invoker.Invoke(Sub()
                                       Main = Robot.My.MyProject.Forms.Fire
                                       Main.Show()
                                   End Sub)
                    WaitFor(Function() Main.GetValue("Imager") = Robot.Deploy.ApplicPath)
                End If
            End SyncLock
            Return Main
        End Get
    End Property

    Public Function OnUi(Of T)(ByVal work As Func(Of T)) As T
        Return CType(Fire.Invoke(work), T)
    End Function

    Public Sub OnUi(ByVal work As Action)
        Fire.Invoke(work)
    End Sub

    ''' <summary>
    ''' Runs a script on an empty data stack as the Do button does; gives what Run answers and
    ''' the stack it leaves, bottom first, and empties it again.
    ''' </summary>
    Public Function Runs(ByVal script As String, Optional ByRef stack As Object() = Nothing) As Boolean
        Dim left As New List(Of Object)
        Runs = OnUi(Function()
                        Robot.BasisB.DataStack.Clear()
                        Dim ran As Boolean = Fire.Run(script)
                        For s As Integer = 1 To Robot.BasisB.DataStack.Count
                            left.Add(Robot.BasisB.DataStack.Idx(s))
                        Next
                        Robot.BasisB.DataStack.Clear()
                        Return ran
                    End Function)
        stack = left.ToArray()
    End Function

    ''' <summary>
    ''' The stack a script leaves, as texts, bottom first; the script must run without error.
    ''' </summary>
    Public Function Results(ByVal script As String) As String()
        Dim stack As Object() = Nothing
        Assert.True(Runs(script, stack), "script failed: " & script & " / " & Robot.ErrorManager.GlobalDescriber)
        Return Array.ConvertAll(stack, Function(o) CStr(o))
    End Function

    ''' <summary>
    ''' Waits, while the program's timers and events run, until the condition holds on the
    ''' program's thread; False when the time runs out.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 10000) As Boolean
        Dim until As Date = Now.AddMilliseconds(ms)
        Do
            If CBool(Invoker.Invoke(condition)) Then Return True
            Thread.Sleep(50)
        Loop While Now < until
        Return False
    End Function

    ''' <summary>
    ''' A new empty folder for a test's files, ending in the path separator.
    ''' </summary>
    Public Function Folder() As String
        Dim made As String = IO.Path.Combine(IO.Path.GetTempPath(), "robot-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(made)
        Return made & IO.Path.DirectorySeparatorChar
    End Function

End Module
