Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' The open directory lists of File.DirOpen, and the script lookup of flex, call, call1, call2
''' and filer.
''' </summary>
Module File

    ' The open directory lists, each under the key Socker gives its handle; Fire_Load makes it.
    Public FileTock As Collection

    ''' <summary>
    ''' One open directory list: the names found, and how many of them were handed out.
    ''' </summary>
    Public Class Filing
        Public Ordinal As Integer
        Public Files() As String
    End Class

    ''' <summary>
    ''' The key in FileTock of the list with handle n.
    ''' </summary>
    Public Function Socker(ByVal n As Integer) As String
        Return "Fsck" & n
    End Function

    ''' <summary>
    ''' The list with handle n; a handle not open raises an error.
    ''' </summary>
    Public Function FileSoct(ByVal n As Integer) As Filing
        Return FileTock.Item(Socker(n))
    End Function

    ''' <summary>
    ''' File. verbs that Fire.SupFilex does not take. Returns False for a verb it does not know.
    ''' </summary>
    Public Function SupFile(ByVal verbsuf As String) As Boolean
        SupFile = True
        On Error GoTo Errors
        Select Case verbsuf
            Case Else
                SupFile = False
        End Select
        On Error GoTo 0
        Exit Function

Errors:
        If Fire.Erring(Err.Number, Err.Source & "/File Support/" & verbsuf, Err.Description) Then
            Resume Next
        End If
    End Function

    ''' <summary>
    ''' The name (without its folder) of the script at path, given with or without its ".txt":
    ''' "C:\s\go" or "C:\s\go.txt" give "go.txt" when that file is there, otherwise "".
    ''' </summary>
    Public Function Flexer(ByVal path As String) As String
        Return FlexExt(path, "txt")
    End Function

    ''' <summary>
    ''' The name (without its folder) of the file at path with the extension ext ("txt"), given
    ''' with or without it; "" when there is no such file.
    ''' </summary>
    Public Function FlexExt(ByVal path As String, ByVal ext As String) As String
        FlexExt = ""
        If Strings.Right(path, Len(ext) + 1) <> "." & ext Then path = path & "." & ext
        If My.Computer.FileSystem.FileExists(path) Then
            FlexExt = Mid(path, InStrRev(Replace(path, "/", "\"), "\") + 1)
        End If
    End Function

    ''' <summary>
    ''' Runs the script file at path, followed by tail, in place in the running script: it goes on
    ''' after the verb that called it once the file's text and tail are done.
    ''' </summary>
    Public Sub FlexGo(ByVal path As String, ByVal tail As String)
        ' Read in the ANSI code page, like an @file@ include.
        Fire.Run(FileIO.FileSystem.ReadAllText(path, Ansi()) & tail)
    End Sub

    ''' <summary>
    ''' The ANSI code page, the one Asc reads characters in: script files and the files of the text
    ''' verbs are read and written in it.
    ''' </summary>
    Public Function Ansi() As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
    End Function

End Module
