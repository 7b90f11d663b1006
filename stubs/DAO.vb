' Stand-in for DAO (the data access objects library). It is not DAO: it is a small replacement
' written for this program, reading a plain text data file and doing the table look-ups the
' program asks for (open a database, open a table, choose an index, seek on it, read fields).
'
' The data file holds one item a line, the parts separated by tabs:
'   Table   <table name>
'   Column  <column name>  <Text or Long>
'   Index   <index name>   <column> [<column>]
'   Row     <value>        <value> ...          (one value for each column, in column order)
' Column, Index and Row lines belong to the last Table line above them. Long values may be
' written in decimal or as &H hex. Empty lines and lines that begin with ' are skipped.
Namespace DAO

    Public Enum RecordsetTypeEnum
        dbOpenTable = 1
    End Enum

    Public Class DBEngine
        Private ReadOnly works() As Workspace = {New Workspace}

        Public ReadOnly Property Workspaces(ByVal index As Integer) As Workspace
            Get
                Return works(index)
            End Get
        End Property
    End Class

    Public Class Workspace
        Public Function OpenDatabase(ByVal name As String) As Database
            Return New Database(name)
        End Function
    End Class

    Public Class Database
        Private ReadOnly tables As New Dictionary(Of String, TableData)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal name As String)
            Dim table As TableData = Nothing
            Dim parts() As String
            Dim values() As Object
            Dim i As Integer
            For Each line As String In System.IO.File.ReadAllLines(name)
                If line.Length = 0 OrElse line.StartsWith("'") Then Continue For
                parts = line.Split(ControlChars.Tab)
                Select Case parts(0)
                    Case "Table"
                        table = New TableData
                        tables.Add(parts(1), table)
                    Case "Column"
                        table.Columns.Add(parts(1), table.Columns.Count)
                        table.IsLong.Add(parts(2) = "Long")
                    Case "Index"
                        Dim cols(parts.Length - 3) As Integer
                        For i = 2 To parts.Length - 1
                            cols(i - 2) = table.Columns(parts(i))
                        Next
                        table.Indexes.Add(parts(1), cols)
                    Case "Row"
                        ReDim values(table.Columns.Count - 1)
                        For i = 0 To table.Columns.Count - 1
                            If table.IsLong(i) Then values(i) = CLng(parts(i + 1)) Else values(i) = parts(i + 1)
                        Next
                        table.Rows.Add(values)
                    Case Else
                        Throw New FormatException(name & ": unknown line: " & line)
                End Select
            Next
        End Sub

        Public Function OpenRecordset(ByVal name As String, ByVal type As RecordsetTypeEnum) As Recordset
            Return New Recordset(tables(name))
        End Function
    End Class

    ' A table-type recordset: an index chosen by name, Seek on it, and the fields of the row found.
    Public Class Recordset
        Private ReadOnly table As TableData
        Private indexName As String = ""
        Private indexCols() As Integer
        Private current() As Object
        Private notFound As Boolean

        Friend Sub New(ByVal table As TableData)
            Me.table = table
        End Sub

        Public Function Clone() As Recordset
            Return New Recordset(table)
        End Function

        ''' <summary>Lets the current row go; the recordset is not used after this.</summary>
        Public Sub Close()
            current = Nothing
        End Sub

        Public Property Index() As String
            Get
                Return indexName
            End Get
            Set(ByVal value As String)
                indexCols = table.Indexes(value)
                indexName = value
            End Set
        End Property

        ' Positions on the first row whose index columns equal the keys (the first key for the
        ' first column, the second for the second); the program gives a key for each column.
        Public Sub Seek(ByVal comparison As String, ByVal key1 As Object, Optional ByVal key2 As Object = Nothing)
            Dim keys() As Object
            Dim i As Integer
            Dim same As Boolean
            If comparison <> "=" Then Throw New NotSupportedException("Seek: only ""="" is supported, not """ & comparison & """")
            If key2 Is Nothing Then keys = New Object() {key1} Else keys = New Object() {key1, key2}
            current = Nothing
            For Each row As Object() In table.Rows
                same = True
                For i = 0 To keys.Length - 1
                    If CompareValues(indexCols(i), row(indexCols(i)), keys(i)) <> 0 Then same = False : Exit For
                Next
                If same Then current = row : Exit For
            Next
            notFound = (current Is Nothing)
        End Sub

        Public ReadOnly Property NoMatch() As Boolean
            Get
                Return notFound
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal name As String) As Field
            Get
                Return New Field(Me, table.Columns(name))
            End Get
        End Property

        Friend Function ValueAt(ByVal column As Integer) As Object
            If current Is Nothing Then Throw New InvalidOperationException("There is no current record")
            Return current(column)
        End Function

        Private Function CompareValues(ByVal column As Integer, ByVal a As Object, ByVal b As Object) As Integer
            If table.IsLong(column) Then
                Return CLng(a).CompareTo(CLng(b))
            Else
                Return StrComp(CStr(a), CStr(b), CompareMethod.Text)
            End If
        End Function
    End Class

    Public Class Field
        Private ReadOnly owner As Recordset
        Private ReadOnly column As Integer

        Friend Sub New(ByVal owner As Recordset, ByVal column As Integer)
            Me.owner = owner
            Me.column = column
        End Sub

        ' The value of this field in the recordset's current row.
        Public ReadOnly Property Value() As Object
            Get
                Return owner.ValueAt(column)
            End Get
        End Property
    End Class

    Friend Class TableData
        Public ReadOnly Columns As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly IsLong As New List(Of Boolean)
        Public ReadOnly Indexes As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Rows As New List(Of Object())
    End Class

End Namespace
