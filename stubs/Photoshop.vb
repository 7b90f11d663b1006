' Plain stand-in for the Photoshop host program. It is not Photoshop and does no image work: it
' only gives the Photon window the objects and calls its code uses, so that the code can run.
' Reached by CreateObject("Photoshop.Application").
Namespace Photoshop

    <System.Runtime.InteropServices.ProgId("Photoshop.Application")> _
    Public Class Application
        ' Runtime ids: a new string id gets the next number, all of them below &H20202020 (the
        ' smallest four-character code).
        Private ReadOnly idsByName As New Dictionary(Of String, Integer)
        Private ReadOnly namesById As New Dictionary(Of Integer, String)
        Private ReadOnly doc As New Document

        Public ReadOnly Property ActiveDocument() As Document
            Get
                Return doc
            End Get
        End Property

        Public Function StringIDToTypeID(ByVal stringID As String) As Integer
            Dim typeID As Integer
            If Not idsByName.TryGetValue(stringID, typeID) Then
                typeID = idsByName.Count + 1
                idsByName.Add(stringID, typeID)
                namesById.Add(typeID, stringID)
            End If
            Return typeID
        End Function

        ' Gives back the string id of a runtime id, "" for a number never handed out.
        Public Function TypeIDToStringID(ByVal typeID As Integer) As String
            Dim stringID As String = Nothing
            If namesById.TryGetValue(typeID, stringID) Then Return stringID
            Return ""
        End Function

        ' The descriptor of what the reference points at, made from what was put into it: a
        ' property gives its key (value: the class), an enumerated part its enum type (value: the
        ' enum value), an index its class (value: the index).
        Public Function ExecuteActionGet(ByVal reference As ActionReference) As ActionDescriptor
            Dim result As New ActionDescriptor
            For Each part As Integer() In reference.Parts
                Select Case part(0)
                    Case ActionReference.PROPERTYPART
                        result.Put(part(2), part(1))
                    Case ActionReference.ENUMERATEDPART
                        result.Put(part(2), part(3))
                    Case ActionReference.INDEXPART
                        result.Put(part(1), part(2))
                End Select
            Next
            Return result
        End Function
    End Class

    Public Class ActionReference
        Friend Const PROPERTYPART As Integer = 1
        Friend Const ENUMERATEDPART As Integer = 2
        Friend Const INDEXPART As Integer = 3
        ' Each part as put: kind, class, then the values.
        Friend ReadOnly Parts As New List(Of Integer())

        Public Sub PutEnumerated(ByVal desiredClass As Integer, ByVal enumType As Integer, ByVal value As Integer)
            Parts.Add(New Integer() {ENUMERATEDPART, desiredClass, enumType, value})
        End Sub

        Public Sub PutProperty(ByVal desiredClass As Integer, ByVal value As Integer)
            Parts.Add(New Integer() {PROPERTYPART, desiredClass, value})
        End Sub

        Public Sub PutIndex(ByVal desiredClass As Integer, ByVal value As Integer)
            Parts.Add(New Integer() {INDEXPART, desiredClass, value})
        End Sub
    End Class

    Public Class ActionDescriptor
        Private ReadOnly keys As New List(Of Integer)
        Private ReadOnly values As New List(Of Object)

        Friend Sub Put(ByVal key As Integer, ByVal value As Object)
            Dim at As Integer = keys.IndexOf(key)
            If at < 0 Then
                keys.Add(key)
                values.Add(value)
            Else
                values(at) = value
            End If
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return keys.Count
            End Get
        End Property

        Public Function GetKey(ByVal index As Integer) As Integer
            Return keys(index)
        End Function

        Public Function HasKey(ByVal key As Integer) As Boolean
            Return keys.Contains(key)
        End Function

        Public Function GetString(ByVal key As Integer) As String
            Return CStr(values(keys.IndexOf(key)))
        End Function
    End Class

    Public Class Document
        Private ReadOnly docLayers As New Layers
        Private ReadOnly active As Layer

        Public Sub New()
            active = New Layer
            docLayers.Add(active)
        End Sub

        Public ReadOnly Property Layers() As Layers
            Get
                Return docLayers
            End Get
        End Property

        Public ReadOnly Property ActiveLayer() As Layer
            Get
                Return active
            End Get
        End Property
    End Class

    ' The layers of a document, numbered from 1 at the top.
    Public Class Layers
        Private ReadOnly list As New List(Of Layer)

        Friend Sub Add(ByVal layer As Layer)
            list.Add(layer)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Layer
            Get
                Return list(index - 1)
            End Get
        End Property

        Public Function Index(ByVal layer As Layer) As Integer
            Return list.IndexOf(layer) + 1
        End Function
    End Class

    Public Class Layer
    End Class

    ' Declared by the Photon window; it calls none of their members.
    Public Class PathItem
    End Class
    Public Class SubPathItem
    End Class
    Public Class PathPoint
    End Class
    Public Class Selection
    End Class
    Public Class Channel
    End Class
    Public Class TextFont
    End Class
    Public Class SolidColor
    End Class
    Public Class RGBColor
    End Class
    Public Class CMYKColor
    End Class
    Public Class LabColor
    End Class
    Public Class HSBColor
    End Class
    Public Class GrayColor
    End Class

End Namespace
