Imports System.Environment
Imports system.Threading
Imports System.Math
Imports DAO
Imports System.Windows.Forms
Imports System.IO
Imports Photoshop
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Photon
    Inherits System.Windows.Forms.Form
    Private components As System.ComponentModel.IContainer
    Public MepId As Integer
    Public MepStr As String
    Public EvBypass As Boolean
    Const MAX_KEYS As Integer = 1980
    ''' <summary>
    ''' This is the lowest four-character hash whose bytes are all at least &amp;H20. Values below
    ''' it are not treated as text hashes.
    ''' </summary>
    Const SMALLESTHASHVALUE As Integer = &H20202020
    Const phKeySelection As Integer = &H6673656C

    '-------------------------------------------------------------------------------
    ' Photoshop dictionary database objects
    Dim phors As DAO.Recordset 'Photoshop Dictionary Recordset
    Dim dbtarg As DAO.Database
    Dim worktarg As DAO.Workspace
    '-------------------------------------------------------------------------------
    ' Photon Global Variables, most used temporarily
    Dim PSError As String
    Dim PSMsg As String
    Dim gResultString As String
    Dim descCounter, refCounter, listCounter As Long
    Dim gResult, gMoreKeyDesc As ActionDescriptor
    Dim Regioner As Object
    Dim AnchObj As Object
    Dim ObjAlias As Boolean
    Dim tobjer As Object ' target object (path,region,etc)
    Dim PathObj As PathItem
    Dim SubPathObj As SubPathItem
    Dim SubPoint As PathPoint
    Dim classAnchor As Long
    Dim typeStrAnchor, valueStrAnchor As String
    Dim SeleObj As Selection
    Dim ChanObj As Channel
    Dim LsetObj As Object ' Either layer, layersets, or base document

    Dim PhoError As String
    Dim texulter As String
    Dim num1 As Long
    Dim num2 As Long
    Dim num3 As Long
    Dim num4 As Long
    Dim factdouble As Double
    Dim ColorMod As Object
    Dim PhoFound As Long
    Dim curobj As Object
    Dim phoindex As Long
    Dim phoname As String
    Dim logv1, logv2, logv3, logv4 As Boolean
    Dim phostr1, phostr2 As String
    Dim OpValue As Double
    Dim FontObj As TextFont
    Dim anchorx As Double
    Dim anchory As Double
    Dim num5, num6, num7, num8 As Long
    Dim texter As String
    Dim colred As Double
    Dim mustdesc As ActionDescriptor
    Dim enum1, enum2 As Long
    Dim PhoEnum As Long
    Dim PhoString As String
    Dim workcolor As SolidColor
    Dim workrgb As RGBColor
    Dim workcmyk As CMYKColor
    Dim worklab As LabColor
    Dim workhsb As HSBColor
    Dim workgray As GrayColor
    Dim a As Long

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Photon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "Photon"
        Me.Text = "Photon"
        Me.ResumeLayout(False)

    End Sub

    '-------------------------------------------------------------------------------
    ' Photoshop Conversions between long, string, types etc
    '-------------------------------------------------------------------------------
    Function GetRegioner() As Object ' collects coords for 1-2-3 reference coord 4 selections
        Dim region(4) As Double
        ' The stack is last in, first out, so the coordinates are popped in the reverse of their
        ' push order: left, top, right, bottom.
        region(3) = BasisB.PopObject() ' bottom coord
        region(2) = BasisB.PopObject() ' right coord
        region(1) = BasisB.PopObject() ' top coord
        region(0) = BasisB.PopObject() ' left coord
        ' The array is declared (4), so it has five elements, and element 4 is left at 0.
        GetRegioner = region
    End Function
    Function HashToString(ByVal hash As Long) As String
        ' Convert a 4 byte hash back into a string type id.
        ' NOTE: If passed values are out of bounds then this function will still
        ' return a valid typeid, but will clip the values
        ' You should be ok if the values are: 0 < 3oo,ooo,ooo and &H20202020 < hash < &H7E7E7E7E
        On Error Resume Next
        Dim curPos As Integer
        Dim divisor As Long
        Dim quotient As Long
        HashToString = "'"
        For curPos = 1 To 4
            ' The divisors are 16777216, 65536, 256 and 1, taking the bytes from highest to
            ' lowest.
            divisor = CLng(256 ^ (4 - curPos))
            ' CLng rounds to the nearest whole number rather than truncating.
            quotient = CLng(hash / divisor)
            hash = hash - (divisor * quotient)
            HashToString = HashToString & Chr(quotient)
        Next curPos
        HashToString = HashToString & "'"
    End Function
    Function StringToHash(ByVal inString As String) As Long
        ' Convert a typeID in string form into a 4 character hash. We can handle both 
        ' 4 character hashes enclosed within single quotes (') and single character hashes
        ' that do not have single quotes. 1 character hashes are stored with spaces for their
        ' first 3 characters.
        ' StringToHash() has a large domain but a small range for each given Hash type.
        ' Each hash type HAS TO BE 4 bytes in length
        On Error Resume Next
        Dim curPos As Integer ' curPos iterates 1 through 4 (for each character in the string)
        Dim tFound As Integer
        Dim term As Long
        StringToHash = 0
        ' A string longer than the quoted six characters is marked -1 here, so the quoted branch
        ' below still fails when extra text follows the closing quote.
        If Len(inString) > 6 Then StringToHash = -1  ' prepare for a formatting error
        tFound = InStr(1, inString, Chr(39), CompareMethod.Text) ' look for a leading single quote
        If tFound = 0 Then ' There is no leading single quote
            ' The english language has a large domain and a small range. Photoshop does not play nice with english.
            If Len(inString) = 4 Then ' lengths other than 4 indicate an error
                ' good to go...
            Else
                StringToHash = -1  ' ... no go
            End If
        Else ' there is a leading single quote, so assume a trailing quote
            tFound = InStr(1 + tFound, inString, Chr(39), CompareMethod.Text) ' find the trailing single quote
            If tFound = 6 Then ' The trailing quote is supposed to be at position six in the string
                inString = Mid(inString, 2, 4) ' strip the leading and trailing quotes
            Else
                StringToHash = -1 ' the trailing quote isn't there or is in the wrong place
            End If
        End If
        ' -1 is the failure value, so any malformed input returns -1 and never a partial sum.
        If StringToHash <> -1 Then ' we only proceed if no errors were found in the formatting
            If StrComp(inString, "", CompareMethod.Text) = 0 Then
                ' nothing to do for an empty string
            Else
                For curPos = 1 To 4
                    ' Each character fills one byte, first character highest. For example, 'Msge'
                    ' gives 77*16777216 + 115*65536 + 103*256 + 101 = 1299408741, the message key
                    ' used below.
                    term = Asc(Mid(inString, curPos, 1)) * (256 ^ (4 - curPos))
                    StringToHash = StringToHash + term
                Next curPos
            End If
        End If
    End Function
    Public Function DictToLong(ByVal inputStr As String) As Long
        ' Converts the Photoshop String value associated with an ID to a Photoshop Long value
        ' For integers it returns the long value and the associated dictionary key, for text
        ' it returns -1 and a Null value for the associated dictionary key.
        Dim CurrentRecordset As Recordset = phors.Clone
        On Error Resume Next
        DictToLong = -1
        CurrentRecordset.Index = "StrStr"
        CurrentRecordset.Seek("=", inputStr)
        If CurrentRecordset.NoMatch = True Then
            'NO MATCH ERROR
        Else
            DictToLong = CurrentRecordset.Fields("LongVal").Value
        End If
        ' -1 means "not found" here, so a dictionary row whose LongVal is -1 is treated as missing
        ' and the input is hashed instead.
        If DictToLong = -1 Then ' not found in the dictionary
            DictToLong = StringToHash(inputStr) ' try it as a simple string value
        End If
        On Error GoTo 0
        CurrentRecordset.Close()
        CurrentRecordset = Nothing
    End Function
    Function StrToLong(ByVal inputStr As String) As Long
        ' This function returns the Long version of a string
        ' It will return -1 if no dictionary entry is found
        On Error Resume Next
        StrToLong = -1
        ' This uses phors itself, so its Index and current record stay moved after the call,
        ' unlike DictToLong and LongToDict.
        phors.Index = "StrStr"
        phors.Seek("=", inputStr)
        If phors.NoMatch = True Then
            'NO MATCH ERROR
        Else
            StrToLong = phors.Fields("LongVal").Value
        End If
        If StrToLong = -1 Then ' not found in the dictionary
            StrToLong = StringToHash(inputStr) ' try it as a simple string value
        End If
        ' This fallback is reached only when the text is neither in the dictionary nor a valid
        ' four-character or quoted hash.
        If StrToLong = -1 Then ' not found in the dictionary
            StrToLong = PSApp.StringIDToTypeID(inputStr) ' true/false or on/off
        End If
        On Error GoTo 0
    End Function
    Public Function LongToDict(ByVal inputLong As Long, ByVal keyType As String) As String
        ' This function returns a brackettd dictionary entry formatted so:
        ' <BasicName> when requested with an enum type (starting 'ph') or
        ' 'PhotoshopRTID' when requested as a simple number.
        Dim CurrentRecordset As Recordset = phors.Clone
        On Error Resume Next
        Dim curpos As Long
        Dim charCode As Long
        LongToDict = ""
        If Len(keyType) > 0 Then
            CurrentRecordset.Index = "Numeric"
            ' The Numeric index seeks on two keys: the number and the first five characters of the
            ' key type, such as "phKey".
            CurrentRecordset.Seek("=", inputLong, Microsoft.VisualBasic.Left(keyType, 5))
        Else
            CurrentRecordset.Index = "LongVal"
            CurrentRecordset.Seek("=", inputLong)
        End If
        If CurrentRecordset.NoMatch = True Then
            'nomatch error , unhandled
        Else
            ' The scan starts at the fourth character to skip the type prefix and returns the text
            ' from the first capital letter on. For example, "phKeySelection" gives "Selection".
            For curpos = 4 To Len(CurrentRecordset.Fields("StrStr").Value)
                charCode = Asc(Mid(CType(CurrentRecordset.Fields("StrStr").Value, String), curpos, 1))
                If (charCode >= 65 And charCode <= 90) Then ' we have a capital letter
                    LongToDict = Mid(CurrentRecordset.Fields("StrStr").Value, curpos)
                    Exit For
                End If
            Next curpos
            If StrComp(LongToDict, "", CompareMethod.Text) = 0 Then ' nothing was found
                LongToDict = CType(CurrentRecordset.Fields("StrStr").Value, String)
            End If
        End If
        ' The comparison is strict, so a value equal to SMALLESTHASHVALUE that has no dictionary
        ' row returns "".
        If (StrComp(LongToDict, "", CompareMethod.Text) = 0) And (inputLong > SMALLESTHASHVALUE) Then
            ' we should have something besides NULL ("") after all attempts are made.
            LongToDict = HashToString(inputLong)
        End If
        On Error GoTo 0
        CurrentRecordset.Close()
        CurrentRecordset = Nothing
    End Function
    Public Function LongToStr(ByVal inputLong As Long, ByVal keyType As String) As String
        ' This function returns a typeID or hashkey as a string.
        ' If the typeID is not found in the dictionary then it returns 
        ' a simple string form (such as 'Hz  ')
        On Error Resume Next
        Dim SmallTF As Boolean = False
        LongToStr = ""
        ' Numbers below the smallest four-byte hash are runtime IDs, so Photoshop converts them
        ' instead of the dictionary.
        If inputLong < SMALLESTHASHVALUE Then
            LongToStr = PSApp.TypeIDToStringID(inputLong)
            SmallTF = True
        End If
        If SmallTF = False Then
            phors.Index = "Numeric"
            phors.Seek("=", inputLong, Microsoft.VisualBasic.Left(keyType, 5))
            If phors.NoMatch = True Then
                'nomatch error , unhandled
            Else
                LongToStr = phors.Fields("StrStr").Value
            End If
        End If
        If (StrComp(LongToStr, "", CompareMethod.Text) = 0) And (inputLong > SMALLESTHASHVALUE) Then
            ' we should have something besides NULL ("") after all attempts are made.
            LongToStr = HashToString(inputLong)
        End If
    End Function
    Sub PushKeysInClass(ByVal inputClass As Long)
        ' 
        ' Takes the passed class enum type ('Chnl' for channel) and finds the
        ' property keys of the targeted object of that class in Photoshop's
        ' descriptor. Places them and their count on the basis stack.
        Dim ActD As ActionDescriptor
        Dim Testref As ActionReference
        Dim PropCounter As Long
        Dim keyIndex As Long
        Testref = New ActionReference
        Testref.PutEnumerated(inputClass, 1332896878, 1416783732) ' 'Ordn', 'Trgt'
        ActD = PSApp.ExecuteActionGet(Testref)
        ' first we have to go through and find out how many keys exist, then push each of them
        If (ActD Is Nothing) Then
            PropCounter = 0
        Else
            PropCounter = ActD.Count
            If PropCounter > 0 Then
                For keyIndex = 0 To PropCounter - 1
                    ' Keys are looked up with the "phKey" type so the dictionary returns key names
                    ' rather than class or enum names.
                    BasisB.PushObject(Me.LongToStr(ActD.GetKey(keyIndex), "phKey"))
                Next keyIndex
            End If
        End If
        ' The count is pushed last so it is on top for the caller. When there is no descriptor,
        ' only 0 is pushed.
        BasisB.PushObject(PropCounter)
    End Sub
    '-------------------------------------------------------------------------------
    ' Photoshop Error Message Handling
    '
    Public Function CheckPlayResult(ByVal result As ActionDescriptor) As Long
        ' Typically checks to see if result exists and if a message was returned
        PSMsg = "None"
        On Error Resume Next
        ' PSMsg is reset first so that a stale message from an earlier call never remains.
        If result Is Nothing Then
            ' A missing result counts as failure here, while CheckPlayNonResult counts it as
            ' success.
            CheckPlayResult = -1
        Else
            If result.HasKey(1299408741) Then 'message key is 'Msge'
                PSMsg = result.GetString(1299408741)
                CheckPlayResult = -1
            Else
                CheckPlayResult = 0
            End If
        End If
    End Function
    Public Function CheckPlayNonResult(ByVal result As ActionDescriptor) As Long
        ' Checks to see if result does not exist (null is success)
        PSMsg = "None"
        On Error Resume Next
        If result Is Nothing Then
            CheckPlayNonResult = 0
        Else
            If result.HasKey(1299408741) Then 'message key is 'Msge'
                PSMsg = result.GetString(1299408741)
                CheckPlayNonResult = -1
            Else
                CheckPlayNonResult = 0
            End If
        End If
    End Function
    Public Function GetBackgroundInfo(ByVal docIndex As Long) As ActionDescriptor
        On Error Resume Next
        Dim backgroundRef As ActionReference
        backgroundRef = New ActionReference
        backgroundRef.PutProperty(1113811788, 1113811815) ' 'BckL', 'Bckg'
        backgroundRef.PutIndex(1147366766, docIndex) ' 'Dcmn'
        GetBackgroundInfo = PSApp.ExecuteActionGet(backgroundRef)
    End Function
    Public Function GetErrorStringFromDescriptor(ByVal desc As ActionDescriptor) As String
        ' checks to see if a 'Msge' property exists, then returns it
        On Error Resume Next
        Dim errReturn As String = ""
        ' If desc is Nothing, the error is resumed and "" is returned.
        If desc.HasKey(1299408741) Then 'message key is 'Msge'
            errReturn = desc.GetString(1299408741)
        End If
        GetErrorStringFromDescriptor = errReturn
    End Function
    Public Function IdxLayer(ByVal idxed As Boolean) As Object
        ' .IdxLayer:BasisLayer
        ' 
        ' Returns the layer object at the index specified 
        ' by Boolean Switch and the time saving value "BasisB.PopObject"
        ' 1 is the bottom, 2 ascends above the lowest layer. 0 and negative numbers Error.
        If idxed Then
            If ObjAlias Then
                ' Layers are numbered from the top, so a count from the bottom maps to Count - n +
                ' 1. For example, with 5 layers, n = 1 gives item 5.
                Return LsetObj.Layers.Item(LsetObj.Layers.Count - CLng(BasisB.PopObject()) + 1)
            Else
                Return PSApp.ActiveDocument.Layers(PSApp.ActiveDocument.Layers.Count - CLng(BasisB.PopObject()) + 1)
            End If
        Else
            Return PSApp.ActiveDocument.ActiveLayer
        End If
    End Function
    Public Function IdxNumber() As Long
        ' This uses the same top-to-bottom mapping as IdxLayer, so the result counts from the
        ' bottom, starting at 1.
        Return PSApp.ActiveDocument.Layers.Count - PSApp.ActiveDocument.Layers.Index(PSApp.ActiveDocument.ActiveLayer) + 1
    End Function
    Function PosVariant(ByVal inpobj As Object) As String
        '.PosVariant:BasisA 
        ' takes proto variant formatting from BasisA code
        ' processes it into a coordinate variant for Photoshop point images
        Dim outstr As String = "empty 0 0 1 1" 'a variant with 2 items
        ' With Nothing, the default two-item string is returned.
        If inpobj Is Nothing Then
        Else
            outstr = "empty "
            ' The loop variable is the tobjer field, so after the call tobjer holds the last
            ' element.
            For Each tobjer In inpobj
                outstr = outstr & VarType(tobjer) & " "
                outstr = outstr & """" & tobjer & """ "
            Next
        End If
        PosVariant = outstr
    End Function
    Function ExpVariant(ByVal inpobj As Object) As String
        ' Takes any scaler object and turns its type and value into a string
        ' Use this to find out how Photoshop is handling the object values
        ExpVariant = "empty "
        ' The array bit is tested with And, so arrays of any element type are expanded element by
        ' element.
        If (VarType(inpobj) And VariantType.Array) Then
            For Each tobjer In inpobj
                ExpVariant = ExpVariant & VarType(tobjer) & " "
                ExpVariant = ExpVariant & """" & tobjer & """ "
            Next
        Else
            ExpVariant = ExpVariant & VarType(inpobj) & " "
            ExpVariant = ExpVariant & """" & inpobj & """ "
        End If
    End Function
End Class
