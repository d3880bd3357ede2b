' Stands in for the host application's library Mellaria.SAF.ServFunctions: its shared service
' functions.
Imports System.Globalization
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions

        Public Function CreateParams() As ISAFParams
            Return New SAFParams
        End Function

        Public Property ParamsValue(ByVal Params As ISAFParams, ByVal Name As String, Optional ByVal Index As String = "") As Object
            Get
                Return Params.Value(Name, Index)
            End Get
            Set(ByVal value As Object)
                Params.Value(Name, Index) = value
            End Set
        End Property

        ''' <summary>Writes a number for SQL, with "." as the decimal separator in any culture.</summary>
        Public Function SQLDouble(ByVal Value As Object) As String
            Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Function

        Public Function BaseCurrencyCode(ByVal SAFConnect As ISAFConnect, ByVal OnDate As Date) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetEmployeeID(ByVal SAFConnect As ISAFConnect) As Integer
            Throw New NotImplementedException()
        End Function

    End Module

End Namespace
