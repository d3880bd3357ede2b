' Stands in for the host application's library Mellaria.SAF.SAFParamsTypeLib: a set of named
' values, each name holding values under an index.
Namespace Mellaria.SAF.SAFParamsTypeLib

    Public Interface ISAFParams
        Property Value(ByVal Name As String, ByVal Index As String) As Object
    End Interface

    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Property Value(ByVal Name As String, ByVal Index As String) As Object Implements ISAFParams.Value
            Get
                Dim v As Object = Nothing
                mValues.TryGetValue(Name & vbNullChar & Index, v)
                Return v
            End Get
            Set(ByVal v As Object)
                mValues(Name & vbNullChar & Index) = v
            End Set
        End Property
    End Class

End Namespace
