Option Compare Text
Option Strict Off
Option Explicit On
''' <summary>
''' The engine's stacks. The data stack is a Stacker kept in Stackr under Stker(ordinal); the call
''' stack is ObjectsC, whose live records lie between FirstC and LastC.
''' </summary>
Module BasisB

    Public DataStack As Stacker
    Public Stackr As Collection
    Public CurrentStack As Integer
    Public SockCounter As Integer
    Public DefaultOrd As Integer

    ''' <summary>
    ''' One record of the call stack. Level 0 marks a free slot, ReturnLevel a return frame (a text
    ''' and the place to resume it), any other level a call: code pushed to be run later.
    ''' </summary>
    Public Structure CallRecord
        Dim Level As Integer
        Dim Verb As String
        Dim Position As Integer
    End Structure
    Public Const ReturnLevel As Integer = -1
    Public ObjectsC() As CallRecord
    Public RecordCountC As Integer
    Public FirstC As Integer
    Public LastC As Integer
    ''' <summary>
    ''' Records at or below LockC belong to a run that failed: the error view still lists them,
    ''' but nothing resumes or runs them, and the next run that ends lets them go.
    ''' </summary>
    Public LockC As Integer

    '€€ Data stack

    Public Function Stker(ByVal ordinal As Integer) As String
        Return "Stk" & ordinal
    End Function

    ''' <summary>
    ''' Makes the default data stack under the ordinal and selects it for the Stack. verbs.
    ''' </summary>
    Public Sub Stacking(ByVal ordinal As Integer)
        DataStack = New Stacker
        Stackr.Add(DataStack, Stker(ordinal))
        CurrentStack = ordinal
    End Sub

    ''' <summary>
    ''' The stack kept under the ordinal. -1 makes a new stack under the next ordinal of SockCounter.
    ''' </summary>
    Public Function Stackt(ByVal ordinal As Integer) As Stacker
        If ordinal < 0 Then
            SockCounter = SockCounter + 1
            ordinal = SockCounter
            Stackr.Add(New Stacker, Stker(ordinal))
        End If
        Return Stackr.Item(Stker(ordinal))
    End Function

    Public Sub PushObject(ByVal pushed As Object)
        DataStack.Push(pushed)
    End Sub

    Public Function PopObject() As Object
        Return DataStack.Pop()
    End Function

    ''' <summary>
    ''' Pushes the text of the value, so True goes on as "True" and 5 as "5".
    ''' </summary>
    Public Sub PushStr(ByVal pushed As Object)
        PushObject(CheckNull(pushed))
    End Sub

    Public Sub PushLogical(ByVal logical As Boolean)
        PushObject(logical)
    End Sub

    Public Function PopLong() As Long
        Return CLng(GlobalNumeric(PopObject()))
    End Function

    Public Function PopInt() As Integer
        Return CInt(GlobalNumeric(PopObject()))
    End Function

    Public Function PopShort() As Short
        Return CShort(GlobalNumeric(PopObject()))
    End Function

    Public Function PopDouble() As Double
        Return GlobalNumeric(PopObject())
    End Function

    ''' <summary>
    ''' An OLE colour number, as Time.Hwnd or the Colors verbs give numbers, turned into a colour.
    ''' </summary>
    Public Function PopColor() As System.Drawing.Color
        Return System.Drawing.ColorTranslator.FromOle(PopInt())
    End Function

    ''' <summary>
    ''' A logical from the stack: a Boolean as it is, a number is true unless zero, "" is false,
    ''' and the texts True and False (any case) as they read. Other text raises an error.
    ''' </summary>
    Public Function PopLogic() As Boolean
        Dim popped As Object = PopObject()
        If TypeOf popped Is Boolean Then Return popped
        Dim texted As String = CheckNull(popped)
        If Len(texted) = 0 Then Return False
        If IsNumeric(texted) Then Return Val(texted) <> 0
        Return CBool(texted)
    End Function

    ''' <summary>
    ''' The words that the engine writes into code for a logical; SupBase pushes them back.
    ''' </summary>
    Public Function Logic(ByVal logical As Boolean) As String
        Return IIf(logical, "true", "false")
    End Function

    ''' <summary>
    ''' "" for Nothing or DBNull, otherwise the value's text (a window handle's number too).
    ''' </summary>
    Public Function CheckNull(ByVal checked As Object) As String
        If IsNothing(checked) OrElse IsDBNull(checked) Then Return ""
        If TypeOf checked Is IConvertible Then Return CStr(checked)
        Return checked.ToString()
    End Function

    ''' <summary>
    ''' The number a stack value stands for: "" is 0, True is -1, numeric text its value, any other
    ''' text the number it begins with (Val), so "12ab" is 12 and "ab" is 0.
    ''' </summary>
    Public Function GlobalNumeric(ByVal numbered As Object) As Double
        If TypeOf numbered Is Boolean Then Return CDbl(numbered)
        Dim texted As String = CheckNull(numbered)
        If IsNumeric(texted) Then Return CDbl(texted)
        Return Val(texted)
    End Function

    ''' <summary>
    ''' The whole number of a Visual Basic literal such as "&amp;H1F" (31) or "&amp;O17" (15).
    ''' </summary>
    Public Function PureInteger(ByVal literal As String) As Integer
        Return CInt(Val(literal))
    End Function

    ''' <summary>
    ''' The value of hex digits: "1F" gives 31, "" gives 0.
    ''' </summary>
    Public Function HexTranslate(ByVal hexed As String) As Long
        If Len(hexed) = 0 Then Return 0
        Return Convert.ToInt64(hexed, 16)
    End Function

    ''' <summary>
    ''' The whole part of a number written in the base, with the digits 0-9 then A-Z: 255 in base 16
    ''' gives "FF".
    ''' </summary>
    Public Function ConvertDecToBaseN(ByVal decimaled As Double, ByVal based As Integer) As String
        Dim digits As String = ""
        Dim whole As Long = Math.Abs(Fix(decimaled))
        Do
            digits = Mid(BaseDigits, CInt(whole Mod based) + 1, 1) & digits
            whole = whole \ based
        Loop While whole > 0
        If decimaled <= -1 Then digits = "-" & digits
        Return digits
    End Function

    ''' <summary>
    ''' The number that digits written in the base stand for: "FF" in base 16 gives 255. A digit
    ''' that does not belong to the base raises an error.
    ''' </summary>
    Public Function ConvertBaseNToDec(ByVal digits As String, ByVal based As Integer) As Double
        Dim total As Double = 0
        Dim negative As Boolean = Strings.Left(digits, 1) = "-"
        Dim digit As Integer
        If negative Then digits = Mid(digits, 2)
        For Each c As Char In digits
            digit = InStr(1, BaseDigits, c, CompareMethod.Text) - 1
            If digit < 0 Or digit >= based Then Err.Raise(5, "BaseN", "Not a digit of base " & based & ": " & c)
            total = total * based + digit
        Next
        Return IIf(negative, -total, total)
    End Function
    Private Const BaseDigits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    '€€ Call stack

    ''' <summary>
    ''' Adds a record on top of the call stack; 2048 records at most. The first record of a run
    ''' after a failed one lets the failed run's records go.
    ''' </summary>
    Public Sub AddCall(ByVal level As Integer, ByVal verbed As String, ByVal positioned As Integer)
        If LockC > 0 Then ClearCalls()
        If LastC >= UBound(ObjectsC) Then Err.Raise(-14, "Calls", "Call stack full")
        If RecordCountC = 0 Then FirstC = 1
        LastC = LastC + 1
        ObjectsC(LastC).Level = level
        ObjectsC(LastC).Verb = verbed
        ObjectsC(LastC).Position = positioned
        RecordCountC = RecordCountC + 1
    End Sub

    ''' <summary>
    ''' Frees a record; free records on top are given back.
    ''' </summary>
    Public Sub DropCall(ByVal record As Integer)
        ObjectsC(record).Level = 0
        ObjectsC(record).Verb = ""
        RecordCountC = RecordCountC - 1
        Do While LastC > 0 AndAlso ObjectsC(LastC).Level = 0
            LastC = LastC - 1
        Loop
        If RecordCountC = 0 Then ClearCalls()
        If LockC > LastC Then LockC = LastC
    End Sub

    ''' <summary>
    ''' The index of the back-th newest unlocked return frame (ReturnLevel) or call (any other
    ''' level), or 0 when there is none.
    ''' </summary>
    Public Function NewestCall(ByVal level As Integer, Optional ByVal back As Integer = 1) As Integer
        Dim s As Integer
        For s = LastC To LockC + 1 Step -1
            If ObjectsC(s).Level <> 0 And ((ObjectsC(s).Level = ReturnLevel) = (level = ReturnLevel)) Then
                back = back - 1
                If back <= 0 Then Return s
            End If
        Next
        Return 0
    End Function

    Public Sub ClearCalls()
        Dim s As Integer
        For s = FirstC To LastC
            ObjectsC(s).Level = 0
            ObjectsC(s).Verb = ""
        Next
        RecordCountC = 0
        FirstC = 0
        LastC = 0
        LockC = 0
    End Sub

End Module
