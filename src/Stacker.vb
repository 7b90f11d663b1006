Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' A stack of script values: the data stack, the Mep event queue and the stacks of Stack.Start.
''' Entries are numbered from 1 at the bottom (First) to Count at the top (Last), as the error
''' view lists them.
''' </summary>
Public Class Stacker

    Private ReadOnly Items As New System.Collections.Generic.List(Of Object)

    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property First() As Integer
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property Last() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Sub Push(ByVal pushed As Object)
        Items.Add(pushed)
    End Sub

    ''' <summary>
    ''' Takes the top entry off; an empty stack raises an error.
    ''' </summary>
    Public Function Pop() As Object
        If Items.Count = 0 Then Err.Raise(-13, "Stacker", "Stack is empty")
        Pop = Items(Items.Count - 1)
        Items.RemoveAt(Items.Count - 1)
    End Function

    ''' <summary>
    ''' Entry n, counted from the bottom.
    ''' </summary>
    Public Function Idx(ByVal n As Integer) As Object
        Return Items(n - 1)
    End Function

    ''' <summary>
    ''' Sets the stack's index, the number of entries it holds: entries above n are dropped.
    ''' </summary>
    Public Sub Index(ByVal n As Integer)
        If n < Items.Count Then Items.RemoveRange(n, Items.Count - n)
    End Sub

    ''' <summary>
    ''' Turns the top depth entries round: each negative turn brings the deepest of them to the top,
    ''' each positive turn sends the top one down to that depth. Roll(-1, Count) brings the oldest
    ''' entry to the top.
    ''' </summary>
    Public Sub Roll(ByVal turns As Integer, ByVal depth As Integer)
        Dim bottom As Integer = Items.Count - depth
        Dim moved As Object
        Dim turn As Integer
        For turn = 1 To Math.Abs(turns)
            If turns < 0 Then
                moved = Items(bottom)
                Items.RemoveAt(bottom)
                Items.Add(moved)
            Else
                moved = Items(Items.Count - 1)
                Items.RemoveAt(Items.Count - 1)
                Items.Insert(bottom, moved)
            End If
        Next
    End Sub

    Public Sub Clear()
        Items.Clear()
    End Sub

    ''' <summary>
    ''' Lets go of the entries when the engine ends.
    ''' </summary>
    Public Sub Final()
        Items.Clear()
        Items.TrimExcess()
    End Sub

    Public Function IsObjectM(ByVal n As Integer) As Boolean
        Return n >= 1 And n <= Items.Count
    End Function

    Public Function ObjectM(ByVal n As Integer) As Object
        Return CheckNull(Items(n - 1))
    End Function

    ''' <summary>
    ''' Interpret offers an unknown word here before DoBase. A data stack holds no prefix methods of
    ''' its own, so it takes none.
    ''' </summary>
    Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
        Return False
    End Function

End Class
