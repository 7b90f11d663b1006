Option Compare Text
Partial Public Class Photon
    Inherits System.Windows.Forms.Form
    '-------------------------------------------------------------------------------
    ' The Photoshop application, made by the "Open" verb
    Dim PSApp As Photoshop.Application
    Dim PhoFaulting As Boolean
    ' The dictionary file in the working Bin folder, and its table
    Const PHODICTFILE As String = "PhoDict.txt"
    Const PHODICTTABLE As String = "Dictionary"

    '-------------------------------------------------------------------------------
    ' Pho. verbs: take their arguments from the script stack and leave their results on it
    '-------------------------------------------------------------------------------
    Public Function SupPhotoshop(ByVal verbsuf As String) As Boolean
        Dim phoresult As Long = 0
        SupPhotoshop = True
        Err.Clear()

        ' Once "Fault" has set PhoFaulting, no handler is installed, and errors go to the caller
        ' instead of into PhoError.
        If Not PhoFaulting Then
            On Error GoTo PhoFault
        End If

        Select Case verbsuf
            Case "CheckPlayNonResult"
                ' Pushes the message of the descriptor ("None" if it has none); Result gives 0 or -1.
                phoresult = CheckPlayNonResult(BasisB.PopObject())
                BasisB.PushObject(PSMsg)
            Case "CheckPlayResult"
                phoresult = CheckPlayResult(BasisB.PopObject())
                BasisB.PushObject(PSMsg)
            Case "DictToLong"
                phostr1 = BasisB.PopObject()
                BasisB.PushStr(DictToLong(phostr1))
            Case "Error"
                ' Reading the error resets it to "*".
                BasisB.PushStr(PhoError)
                PhoError = "*"
            Case "Fault"
                PhoFaulting = BasisB.PopLogic()
            Case "GetBackgroundInfo"
                ' Pushes the descriptor of the background of the document at the popped index.
                num1 = BasisB.PopLong()
                BasisB.PushObject(GetBackgroundInfo(num1))
            Case "GetErrorStringFromDescriptor"
                PSError = GetErrorStringFromDescriptor(BasisB.PopObject())
                BasisB.PushObject(PSError)
            Case "HashToString"
                num1 = BasisB.PopLong()
                BasisB.PushObject(HashToString(num1))
            Case "LongToDict"
                ' The key type (such as "phKey") is pushed after the number.
                phostr1 = BasisB.PopObject()
                num1 = BasisB.PopLong()
                BasisB.PushObject(LongToDict(num1, phostr1))
            Case "LongToStr"
                phostr1 = BasisB.PopObject()
                num1 = BasisB.PopLong()
                BasisB.PushObject(LongToStr(num1, phostr1))
            Case "Open"
                ' Starts Photoshop and opens the dictionary through the data engine.
                PSApp = CreateObject("Photoshop.Application")
                worktarg = CurrentDB.Workspaces(0)
                dbtarg = worktarg.OpenDatabase(ActBin & PHODICTFILE)
                phors = dbtarg.OpenRecordset(PHODICTTABLE, DAO.RecordsetTypeEnum.dbOpenTable)
            Case "PushKeysInClass"
                ' Pushes the key names, then their count.
                PushKeysInClass(BasisB.PopLong())
            Case "Result"
                BasisB.PushStr(gResultString)
            Case "StringToHash"
                phostr1 = BasisB.PopObject()
                BasisB.PushStr(StringToHash(phostr1))
            Case "StrToLong"
                phostr1 = BasisB.PopObject()
                BasisB.PushStr(StrToLong(phostr1))
            Case Else
                ' False tells the caller this is not a Photoshop verb, so it can be tried elsewhere.
                SupPhotoshop = False
        End Select

        ' "Result" reads gResultString before this line runs, so it reports the previous verb's
        ' outcome.
        gResultString = CStr(phoresult)
        On Error GoTo 0
        Exit Function

' Records number, description and source, then Resume Next continues at the statement after the
' one that failed.
PhoFault:
        PhoError = Format(Err.Number) & ", " & Err.Description & " <" & Err.Source & "> ..."
        phoresult = Err.Number
        Resume Next
    End Function

    '-------------------------------------------------------------------------------
    ' The form's Hub: BaseDistrib hands it the Family.verb calls no family takes while "with"
    ' names the Photon family
    '-------------------------------------------------------------------------------
    Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
        Hub = True
        On Error GoTo EarlyDie
        Select Case moder
            Case "Get"
                Select Case verber
                    Case "VisibleF"
                        BasisB.PushLogical(Visible)
                    Case Else
                        Hub = False
                End Select
            Case "Set"
                Select Case verber
                    Case "VisibleF"
                        If BasisB.PopLogic() Then Show() Else Hide()
                    Case Else
                        Hub = False
                End Select
            Case Else
                Hub = False
        End Select
        On Error GoTo 0
        Exit Function
EarlyDie:
        If GlobalError(Err.Number, Err.Source() & "/Photon Hub/" & moder & "/" & verber, Err.Description()) Then
            Resume Next
        End If
    End Function
End Class
