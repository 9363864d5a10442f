' Stand-in for Spire.Xls (namespace Spire.License), written for this project on NPOI; it is not
' the vendor's library.
Namespace Spire.License
    ''' <summary>The library has nothing to unlock: the key is neither kept nor checked.</summary>
    Public NotInheritable Class LicenseProvider
        Private Sub New()
        End Sub

        Public Shared Sub SetLicenseKey(ByVal key As String)
        End Sub
    End Class
End Namespace
