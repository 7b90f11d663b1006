' Defines a Windows Forms window whose designer part holds timers, buttons, text boxes, a zip
' control and three list controls, alongside a large set of private working fields. Several Win32
' entry points are rewritten as private managed methods built on System.Diagnostics.Process and
' Control.FromHandle, so calls written for the native API keep their signatures and integer return
' codes. OpenProcess hands back the process id itself as the handle, SetPriorityClass looks that
' id up again, and CloseHandle has nothing to release. OpenProcess and SetPriorityClass catch any
' exception and return 0 instead of throwing.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Public Class Fire
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' WithEvents fields declared without New hold Nothing until a control is assigned to them, and
    ''' Handles clauses bound to them only take effect from that assignment.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            ' Owned components are released only on an explicit Dispose; when called from the
            ' finalizer, Disposing is False and managed objects are left alone.
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Because this sits in Finally, the base form's cleanup still runs if disposing a
            ' component throws.
            MyBase.Dispose(Disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tmrAux3 As System.Windows.Forms.Timer
    Friend WithEvents cmdWhereX As System.Windows.Forms.Button
    Friend WithEvents cmdVals As System.Windows.Forms.Button
    Friend WithEvents txtVerbX As System.Windows.Forms.TextBox
    Friend WithEvents tmrAux1 As System.Windows.Forms.Timer
    Friend WithEvents tmrAux2 As System.Windows.Forms.Timer
    Friend WithEvents txtPosX As System.Windows.Forms.TextBox
    Friend WithEvents txtErrNumX As System.Windows.Forms.TextBox
    Friend WithEvents txtErrTextX As System.Windows.Forms.TextBox
    Friend WithEvents txtPumperX As System.Windows.Forms.TextBox
    Friend WithEvents tmrAux5 As System.Windows.Forms.Timer
    Friend WithEvents MaqZip1 As AxBWZipCompress303.AxMaqZip
    Friend WithEvents methPool As AxTListProLibCtl.AxTList
    Friend WithEvents valPool As AxTListProLibCtl.AxTList
    Friend WithEvents mepPool As AxTListProLibCtl.AxTList
#End Region

    Public MepId As Integer
    Public MepStr As String
    Public EvBypass As Boolean
    ''' <summary>
    ''' These values equal the matching ProcessPriorityClass members (Normal 32, Idle 64, High 128,
    ''' RealTime 256), which is what lets SetPriorityClass cast them directly.
    ''' </summary>
    Private Const NORMAL_PRIORITY_CLASS As Integer = &H20
    Private Const IDLE_PRIORITY_CLASS As Integer = &H40
    Private Const HIGH_PRIORITY_CLASS As Integer = &H80
    Private Const REALTIME_PRIORITY_CLASS As Integer = &H100
    Private Restarter As String
    ''' <summary>
    ''' TimeMask clears the sign bit of a 32-bit count, so a wrapped reading of -1 And TimeMask
    ''' gives 2147483647; TimeOver holds just that sign bit, which as an Integer is -2147483648.
    ''' </summary>
    Private Const TimeMask As Integer = &H7FFFFFFF
    Private Const TimeOver As Integer = &H80000000
    Private TimeAbs As Long
    Private TimeBaseline As Long
    Private LastVal As Long
    Private LastMeth As Long
    Private double1 As Double
    Private shellStyle As Long
    Private shellTimeout As Long
    Private token As String
    Private substr As String
    Private toksplit As Long
    Private verbsuf As String
    Private verbroot As String
    Private LocalValve As Boolean
    Private Const PROCESS_DUP_HANDLE As Integer = &H40
    Private TxSort As TxLinear
    Private TxRsort As TxReverse
    Private EndNumSort As EndNumForward
    Private ZipFaulting As Boolean
    Private ZipError As String
    Private zipname As String
    Private opting As String
    Private destname As String
    Private pathname As String
    Private srcname As String
    Private zipresult As Integer
    Private workint As Short
    Private LastZip As Integer
    Private WshShell As Object
    Private oShellLink As Object
    Private dirnx As String
    Private TickCtr As Long
    Private viewerArg As String
    Private logic1 As Boolean
    Private logic2 As Boolean
    Private long1 As Integer
    Private long2 As Integer
    Private long3 As Integer
    Private long4 As Integer
    Private long5 As Integer
    Private long6 As Integer
    Private long7 As Integer
    Private string0 As Object
    Private string1 As String
    Private string2 As String
    Private string3 As String
    Private string4 As String
    Private string5 As String
    Private string6 As String
    Private string7 As String
    Private string8 As String
    Private string9 As String
    Private tempar As Double
    Private tmrcount As Long
    Private ActingPulse As Long
    Private CmdLine As String
    Private DroppedItems As Boolean
    Private lRet As Integer
    Private lProcessID As Integer
    Private lProcessHandle As Integer
    Private tmpDir As System.IO.DirectoryInfo
    Private tmpFile As System.IO.FileInfo
    Private tmpColl() As String
    Private tmpByte As Byte

    ''' <summary>
    ''' Unlike the methods below, this stays a direct user32 import, so it resolves only where that
    ''' library exists.
    ''' </summary>
    Public Declare Function ExitWindows Lib "user32" Alias "ExitWindowsEx" (ByVal dwOptions As Integer, ByVal dwReserved As Integer) As Integer
    Private Function timeGetTime() As Integer
        ' Managed in place of winmm's timeGetTime, which does not load under Mono: milliseconds
        ' since the system started, wrapping the same way.
        Return Environment.TickCount
    End Function
    Private Function GetWindowThreadProcessId(ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
        ' Only this program's own windows can be told apart here; another handle gives process 0.
        lpdwProcessId = 0
        ' Control.FromHandle finds only controls created in this process, so a foreign or invalid
        ' handle ends here with a return of 0 and an id of 0.
        If Control.FromHandle(New IntPtr(hWnd)) Is Nothing Then Return 0
        ' Any recognized handle belongs to this process, so its owner is simply the current
        ' process id.
        lpdwProcessId = GetCurrentProcessId()
        Return 1
    End Function
    ''' <summary>
    ''' The returned handle is the process id: nothing stays open, and CloseHandle does nothing. A
    ''' return of zero means the open failed.
    ''' </summary>
    Private Function OpenProcess(ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
        ' The process id serves as the handle.
        Try
            ' The access mask and inherit flag are ignored. GetProcessById throws when no process
            ' has that id, so a live process returns its own id and a missing one falls through to
            ' the Catch.
            Return Process.GetProcessById(dwProcessId).Id
        Catch
            Return 0
        End Try
    End Function
    Private Function CloseHandle(ByVal hObject As Integer) As Integer
        Return 1
    End Function
    Private Function GetCurrentProcessId() As Integer
        Return Process.GetCurrentProcess.Id
    End Function
    Private Function SetPriorityClass(ByVal hProcess As Integer, ByVal dwPriorityClass As Integer) As Integer
        ' The Win32 priority-class numbers are those of ProcessPriorityClass.
        Try
            ' hProcess is read as a process id, matching what OpenProcess returns; an unknown id,
            ' a denied change or a value outside the enum throws, and the method then yields 0.
            Process.GetProcessById(hProcess).PriorityClass = CType(dwPriorityClass, ProcessPriorityClass)
            Return 1
        Catch
            Return 0
        End Try
    End Function
End Class
