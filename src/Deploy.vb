Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' Where the program runs from and the settings a script works with.
''' </summary>
Module Deploy

    ' The program folder and the start line, the script it runs and its arguments (from index 1).
    Public ApplicPath As String = ""
    Public ApplicLine As String = ""
    Public ArgArray(1) As String
    Public NumArgs As Integer
    ' The working Bin folder, the version folder inside it, and the one tables are read from.
    Public WorkingBin As String = ""
    Public VerBin As String = ""
    Public ActBin As String = ""
    Public HasBin As Boolean
    Public HasVer As Boolean
    Public WorkingSerial As String = ""
    Public CoreVersion As String = ""
    Public Repository As String = ""
    Public AppNamed As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Monitored As Boolean
    Public PipeMethod As String = ""
    ' While set, the pump takes no event and events are dropped (freeze).
    Public ActingValve As Boolean
    Public CurrentViewer As Long
    Public ViewerLoc As String = ""
    Public LastLoc As StdVis.MouReport
    ' The pool indexes: verb or name to the node that holds it.
    Public MethIdx As New Hashtable
    Public ValsIdx As New Hashtable

    ' The named wait of the event verb and of Performer's retry: its name and rounds so far.
    Public CurrentEvent As String = ""
    Public CurrentCount As Integer
    Private Const NamedDoLimit As Integer = 1000

    Public Sub NamedDoStart()
        CurrentCount = 0
    End Sub

    ''' <summary>
    ''' One round of a named wait: lets waiting messages through and answers True once the wait
    ''' has gone on too long.
    ''' </summary>
    Public Function NamedDoEvents(ByVal named As String) As Boolean
        CurrentEvent = named
        CurrentCount = CurrentCount + 1
        System.Windows.Forms.Application.DoEvents()
        Return CurrentCount > NamedDoLimit
    End Function

    ''' <summary>
    ''' Puts the form behind the other windows, as a backing for them.
    ''' </summary>
    Public Sub FormBacking(ByVal backed As System.Windows.Forms.Form)
        backed.SendToBack()
    End Sub

    ''' <summary>
    ''' The file extension of the databases the DAO engine opens.
    ''' </summary>
    Public Function MsAccessExt() As String
        Return ".mdb"
    End Function

    ''' <summary>
    ''' The drive of a path: "C:" of "C:\dir\a.txt", the root of a rooted path, else "".
    ''' </summary>
    Public Function DriveStr(ByVal pathed As String) As String
        If Mid(pathed, 2, 1) = ":" Then Return Strings.Left(pathed, 2)
        Return System.IO.Path.GetPathRoot(pathed)
    End Function

End Module
