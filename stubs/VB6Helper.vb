' Stands in for the host application's library Mellaria.SAF.VB6Helper.
Namespace Mellaria.SAF.VB6Helper

    Public Module VB6Helper
        ''' <summary>Formats a value with one of VB's named or user formats, such as "Fixed".</summary>
        Public Function Vb6Format(ByVal Value As Object, ByVal Style As String) As String
            Return Format(Value, Style)
        End Function
    End Module

End Namespace
