' Stand-in for the client side of the SSTLM licence manager, the maker's licence service, which
' can't be had here. It always refuses: no key, setting, date, host name or caller makes it grant.
Public Class LicenseClient
    ''' <summary>
    ''' Asks the licence server on host for a licence for product; the stand-in refuses.
    ''' </summary>
    Public Function Request(ByVal host As String, ByVal product As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Gives back a granted licence.
    ''' </summary>
    Public Sub Release()
    End Sub
End Class
