Option Strict Off
Option Explicit On
Module UrlSup

    ''' <summary>
    ''' URL-encodes text (the escape verb), through Fire's UrlEncode, with %20 for a space.
    ''' </summary>
    Public Function UrlEnc(ByVal StringToEncode As String) As String
        Return Fire.UrlEncode(StringToEncode, False)
    End Function

End Module
