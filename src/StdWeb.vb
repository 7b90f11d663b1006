Option Compare Text
Option Strict Off
Option Explicit On 
''' <summary>
''' Borderless, taskbar-less window opened by Mep.Start "StdWeb". MepId and MepStr identify it to
''' the engine; its Hub answers the visibility verbs.
''' </summary>
Public Class StdWeb

  '====Robot from the DL do not modify
  Public MepId As Integer
  Public MepStr As String
  '====

  Public EvBypass As Boolean

  ''' <summary>
  ''' Command dispatcher for the scripting engine: "Get" "VisibleF" pushes whether the window shows,
  ''' "Set" "VisibleF" pops it. Returns False for a verb it does not know.
  ''' </summary>
  Public Function Hub(ByVal moder As String, ByVal verber As String, ByVal param As String) As Boolean
    Hub = True
    On Error GoTo EarlyDie
    Select Case moder
      Case "Get"
        Select Case verber
          Case "VisibleF"
            PushLogical(Visible)
          Case Else
            Hub = False
        End Select
      Case "Set"
        Select Case verber
          Case "VisibleF"
            If PopLogic() Then Show() Else Hide()
          Case Else
            Hub = False
        End Select
      Case Else
        Hub = False
    End Select
    On Error GoTo 0
    Exit Function
EarlyDie:
    If GlobalError(Err.Number, Err.Source() & "/StdWeb Hub/" & moder & "/" & verber, Err.Description()) Then
      Resume Next
    End If
  End Function

End Class
