' Stand-in for the Windows Script Host shell object "WScript.Shell" that Fire.Families.vb (SupShell)
' makes with CreateObject("WScript.Shell") to make shortcuts. It is a small replacement written from
' that caller, not the real object: a shortcut is kept as a plain text file of its properties, one
' "Name=value" line each.

Namespace WScript

    <System.Runtime.InteropServices.ProgId("WScript.Shell")>
    Public Class Shell

        ''' <summary>The shortcut of file path: read back from it when the file exists already.</summary>
        Public Function CreateShortcut(ByVal path As String) As Shortcut
            Return New Shortcut(path)
        End Function

    End Class

    ''' <summary>A shortcut; its properties stay in memory until Save writes the file.</summary>
    Public Class Shortcut

        Private ReadOnly mPath As String
        Public Property TargetPath As String = ""
        Public Property Arguments As String = ""
        ''' <summary>1 normal, 3 maximized, 7 minimized.</summary>
        Public Property WindowStyle As Integer = 1
        Public Property HotKey As String = ""
        Public Property Description As String = ""
        Public Property IconLocation As String = ""
        Public Property WorkingDirectory As String = ""

        Public Sub New(ByVal path As String)
            mPath = path
            If Not IO.File.Exists(path) Then Exit Sub
            For Each line As String In IO.File.ReadAllLines(path)
                Dim eq As Integer = line.IndexOf("="c)
                If eq < 0 Then Continue For
                Dim value As String = line.Substring(eq + 1)
                Select Case line.Substring(0, eq)
                    Case "TargetPath" : TargetPath = value
                    Case "Arguments" : Arguments = value
                    Case "WindowStyle" : WindowStyle = CInt(Val(value))
                    Case "HotKey" : HotKey = value
                    Case "Description" : Description = value
                    Case "IconLocation" : IconLocation = value
                    Case "WorkingDirectory" : WorkingDirectory = value
                End Select
            Next
        End Sub

        ''' <summary>The full path of the shortcut file.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return IO.Path.GetFullPath(mPath)
            End Get
        End Property

        ''' <summary>Writes the shortcut file.</summary>
        Public Sub Save()
            IO.File.WriteAllLines(mPath, New String() {
                "TargetPath=" & TargetPath,
                "Arguments=" & Arguments,
                "WindowStyle=" & WindowStyle,
                "HotKey=" & HotKey,
                "Description=" & Description,
                "IconLocation=" & IconLocation,
                "WorkingDirectory=" & WorkingDirectory})
        End Sub

    End Class

End Namespace
