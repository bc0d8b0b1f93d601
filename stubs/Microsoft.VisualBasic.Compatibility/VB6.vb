' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which Mono cannot load:
' only the VB6.Format that KeyManager calls, handed on to Microsoft.VisualBasic's Strings.Format.
Namespace VB6

    Public Module Formatting

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

    End Module

End Namespace
