Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' Orders file names by their text, ignoring case.
''' </summary>
Public Class TxLinear
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return StrComp(x, y, CompareMethod.Text)
    End Function
End Class

''' <summary>
''' Orders file names by their text, ignoring case, last first.
''' </summary>
Public Class TxReverse
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return StrComp(y, x, CompareMethod.Text)
    End Function
End Class

''' <summary>
''' Orders file names by the number that ends the name before its extension, among names that
''' are alike before it, so "Page2.bmp" comes before "Page10.bmp".
''' </summary>
Public Class EndNumForward
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim xstem As String = Nothing, ystem As String = Nothing
        Dim xnum As Double = EndNumber(x, xstem)
        Dim ynum As Double = EndNumber(y, ystem)
        Compare = StrComp(xstem, ystem, CompareMethod.Text)
        If Compare = 0 Then Compare = xnum.CompareTo(ynum)
        If Compare = 0 Then Compare = StrComp(x, y, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' The number that ends the name before its extension (-1 when there is none); stem gets the
    ''' path before that number.
    ''' </summary>
    Private Function EndNumber(ByVal named As String, ByRef stem As String) As Double
        Dim ext As String = System.IO.Path.GetExtension(named)
        stem = Strings.Left(named, Len(named) - Len(ext))
        Dim digits As Integer = 0
        Do While digits < Len(stem) AndAlso Char.IsDigit(stem(Len(stem) - digits - 1))
            digits = digits + 1
        Loop
        If digits = 0 Then Return -1
        EndNumber = CDbl(Strings.Right(stem, digits))
        stem = Strings.Left(stem, Len(stem) - digits)
    End Function
End Class
