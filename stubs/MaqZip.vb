' Stand-in for the MaqZip zip ActiveX control (namespaces AxBWZipCompress303 and
' BWZipCompress303) that Fire hosts as MaqZip1 and drives through the Zip. verbs (ActZip in
' Fire.Mep.vb, the ZipFileInformation handler in Fire.Events.vb). It is not the maker's control: it
' is a small replacement written from those callers, doing the work with System.IO.Compression.
'
' ZipCompress(pathname, srcname, zipname, destname, options)
'   Puts the files matching the mask srcname ("" = all) found in the folder pathname into the
'   archive zipname, under the folder destname inside the archive ("" = its root). An archive
'   that exists already is updated: entries of the same name are replaced, the others kept.
'   options: "R" also takes the matching files of pathname's subfolders, keeping their relative
'   folders.
' ZipUncompress(zipname, srcname, destname, options)
'   Extracts the entries selected by the mask srcname ("" = all; a mask with a folder separator
'   is matched against the whole entry name, else against the entry's file name) into the folder
'   destname, keeping the entries' folders and overwriting files. options: no flags.
' GetZipInfo(zipname)
'   Raises ZipFileInformation once per entry and sets NumberOfFiles, TotalUncompressedSize and
'   TotalCompressedSize.
' Each returns a ZipResult code (0 = done). A missing archive raises error 53.
' Status() gives a ZipStatus: Busy while an operation runs. Nothing else runs meanwhile, so
' CancelOperation, PauseExecution and ResumeExecution only set the status (Cancelled, Paused, and
' from Paused back to Idle). CPUBoost non-zero raises the thread's priority while one runs.

Imports System.IO
Imports System.IO.Compression

Namespace BWZipCompress303

    ''' <summary>Result codes of ZipCompress, ZipUncompress and GetZipInfo.</summary>
    Public Enum ZipResult
        Done = 0
        ''' <summary>No file or entry matched the mask.</summary>
        NothingMatched = 1
    End Enum

    ''' <summary>What Status() reports.</summary>
    Public Enum ZipStatus
        Idle = 0
        Busy = 1
        Paused = 2
        Cancelled = 3
    End Enum

End Namespace

Namespace AxBWZipCompress303

    ''' <summary>Arguments of the ZipFileInformation event: one archive entry.</summary>
    Public Class __MaqZip_ZipFileInformationEvent
        Inherits EventArgs
        Public filename As String
        Public zipMonth As Short
        Public zipDay As Short
        Public zipYear As Short
        Public zipHour As Short
        Public zipMinute As Short
        Public zipSecond As Short
        ''' <summary>CRC-32 of the entry's bytes, as an unsigned value.</summary>
        Public zipCRC32 As Long
        Public zipUncompressedSize As Long

        Public Sub New(ByVal filename As String, ByVal stamp As Date, ByVal crc As Long, ByVal size As Long)
            Me.filename = filename
            zipMonth = CShort(stamp.Month)
            zipDay = CShort(stamp.Day)
            zipYear = CShort(stamp.Year)
            zipHour = CShort(stamp.Hour)
            zipMinute = CShort(stamp.Minute)
            zipSecond = CShort(stamp.Second)
            zipCRC32 = crc
            zipUncompressedSize = size
        End Sub
    End Class

    Public Delegate Sub __MaqZip_ZipFileInformationEventHandler(ByVal sender As Object, ByVal e As __MaqZip_ZipFileInformationEvent)

    ''' <summary>
    ''' The zip control placed on a form. It shows nothing at run time.
    ''' </summary>
    Public Class AxMaqZip
        Inherits AxStandIn

        Public Event ZipFileInformation As __MaqZip_ZipFileInformationEventHandler

        Private mState As BWZipCompress303.ZipStatus = BWZipCompress303.ZipStatus.Idle
        Private mBoost As Short
        Private mFiles As Integer
        Private mUncompressed As Long
        Private mCompressed As Long
        Private Shared CrcTable() As UInteger

        Public Sub New()
            Visible = False
        End Sub


        Public ReadOnly Property NumberOfFiles() As Integer
            Get
                Return mFiles
            End Get
        End Property

        Public ReadOnly Property TotalUncompressedSize() As Long
            Get
                Return mUncompressed
            End Get
        End Property

        Public ReadOnly Property TotalCompressedSize() As Long
            Get
                Return mCompressed
            End Get
        End Property

        ''' <summary>Non-zero raises the thread's priority while an operation runs.</summary>
        Public Property CPUBoost() As Short
            Get
                Return mBoost
            End Get
            Set(ByVal value As Short)
                mBoost = value
            End Set
        End Property

        Public Function Status() As BWZipCompress303.ZipStatus
            Return mState
        End Function

        Public Sub CancelOperation()
            mState = BWZipCompress303.ZipStatus.Cancelled
        End Sub

        Public Sub PauseExecution()
            mState = BWZipCompress303.ZipStatus.Paused
        End Sub

        Public Sub ResumeExecution()
            If mState = BWZipCompress303.ZipStatus.Paused Then mState = BWZipCompress303.ZipStatus.Idle
        End Sub

        ''' <summary>Runs job while Status gives Busy, at a raised priority when CPUBoost is set.</summary>
        Private Sub Working(ByVal job As Action)
            Dim priority As Threading.ThreadPriority = Threading.Thread.CurrentThread.Priority
            mState = BWZipCompress303.ZipStatus.Busy
            If mBoost <> 0 Then Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.AboveNormal
            Try
                job()
            Finally
                Threading.Thread.CurrentThread.Priority = priority
                mState = BWZipCompress303.ZipStatus.Idle
            End Try
        End Sub

        ''' <summary>Hands each entry of the archive zipname to act; a missing archive raises error 53.</summary>
        Private Sub EachEntry(ByVal zipname As String, ByVal act As Action(Of ZipArchiveEntry))
            If Not IO.File.Exists(zipname) Then
                Err.Raise(53, "MaqZip", "Zip archive not found: " & zipname)
            End If
            Using archive As ZipArchive = ZipFile.OpenRead(zipname)
                Working(Sub()
                            For Each entry As ZipArchiveEntry In archive.Entries
                                act(entry)
                            Next
                        End Sub)
            End Using
        End Sub

        Public Function ZipCompress(ByVal pathname As String, ByVal srcname As String, ByVal zipname As String, ByVal destname As String, ByVal options As String) As BWZipCompress303.ZipResult
            Dim result As BWZipCompress303.ZipResult = BWZipCompress303.ZipResult.NothingMatched
            Dim folder As String = If(pathname = "", ".", pathname)
            Dim mask As String = If(srcname = "", "*", srcname)
            Dim depth As SearchOption = If(InStr(options, "R", CompareMethod.Text) > 0, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
            Dim files() As String = Directory.GetFiles(folder, mask, depth)
            Dim prefix As String = (destname & "").Replace("\", "/")
            If prefix <> "" And Not prefix.EndsWith("/") Then prefix &= "/"
            Dim target As String = Path.GetFullPath(zipname)

            If files.Length > 0 Then
                Using archive As ZipArchive = ZipFile.Open(zipname, ZipArchiveMode.Update)
                    Working(Sub()
                                For Each file As String In files
                                    ' The archive does not go into itself when it lies in the folder.
                                    If String.Equals(Path.GetFullPath(file), target, StringComparison.OrdinalIgnoreCase) Then Continue For
                                    ' The found paths begin with the folder as given; the rest names the entry.
                                    Dim entryname As String = prefix & Replace(Replace(file.Substring(folder.Length), "\", "/"), Path.DirectorySeparatorChar, "/").TrimStart("/"c)
                                    Dim old As ZipArchiveEntry = archive.GetEntry(entryname)
                                    If old IsNot Nothing Then old.Delete()
                                    archive.CreateEntryFromFile(file, entryname)
                                    result = BWZipCompress303.ZipResult.Done
                                Next
                            End Sub)
                End Using
            End If
            Return result
        End Function

        Public Function ZipUncompress(ByVal zipname As String, ByVal srcname As String, ByVal destname As String, ByVal options As String) As BWZipCompress303.ZipResult
            Dim result As BWZipCompress303.ZipResult = BWZipCompress303.ZipResult.NothingMatched
            Dim mask As String = If(srcname = "", "*", Replace(srcname, "\", "/"))
            Dim whole As Boolean = InStr(mask, "/") > 0
            Dim folder As String = Path.GetFullPath(If(destname = "", ".", destname))

            EachEntry(zipname, Sub(entry)
                                   Dim tested As String = If(whole, entry.FullName, entry.Name)
                                   If entry.Name = "" And Not whole Then tested = entry.FullName
                                   If Not LCase(tested) Like LCase(mask) Then Return
                                   Dim outpath As String = Path.Combine(folder, Replace(entry.FullName, "/", Path.DirectorySeparatorChar))
                                   If entry.Name = "" Then
                                       ' A folder entry.
                                       Directory.CreateDirectory(outpath)
                                   Else
                                       Directory.CreateDirectory(Path.GetDirectoryName(outpath))
                                       entry.ExtractToFile(outpath, True)
                                   End If
                                   result = BWZipCompress303.ZipResult.Done
                               End Sub)
            Return result
        End Function

        Public Function GetZipInfo(ByVal zipname As String) As BWZipCompress303.ZipResult
            mFiles = 0
            mUncompressed = 0
            mCompressed = 0
            EachEntry(zipname, Sub(entry)
                                   mFiles += 1
                                   mUncompressed += entry.Length
                                   mCompressed += entry.CompressedLength
                                   RaiseEvent ZipFileInformation(Me, New __MaqZip_ZipFileInformationEvent(entry.FullName, entry.LastWriteTime.DateTime, Crc32(entry), entry.Length))
                               End Sub)
            Return BWZipCompress303.ZipResult.Done
        End Function

        ''' <summary>CRC-32 (the zip polynomial) over the entry's uncompressed bytes.</summary>
        Private Shared Function Crc32(ByVal entry As ZipArchiveEntry) As Long
            If CrcTable Is Nothing Then
                Dim table(255) As UInteger
                For n As Integer = 0 To 255
                    Dim c As UInteger = CUInt(n)
                    For k As Integer = 1 To 8
                        If (c And 1UI) <> 0 Then
                            c = &HEDB88320UI Xor (c >> 1)
                        Else
                            c >>= 1
                        End If
                    Next
                    table(n) = c
                Next
                CrcTable = table
            End If

            Dim crc As UInteger = &HFFFFFFFFUI
            Dim buffer(65535) As Byte
            Using stream As Stream = entry.Open()
                Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                Do While count > 0
                    For i As Integer = 0 To count - 1
                        crc = CrcTable(CInt((crc Xor buffer(i)) And &HFFUI)) Xor (crc >> 8)
                    Next
                    count = stream.Read(buffer, 0, buffer.Length)
                Loop
            End Using
            Return CLng(crc Xor &HFFFFFFFFUI)
        End Function

    End Class

End Namespace
