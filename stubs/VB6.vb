' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility library, not to be had
' here): only Format, as Protection.vb and RegKeys.vb call it, handed on to Strings.Format.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            ' VB6 reads mm in a date format as the month; Strings.Format reads it as minutes.
            If TypeOf Expression Is Date Then Style = Style.Replace("mm", "MM")
            Return Strings.Format(Expression, Style)
        End Function
    End Module
End Namespace
