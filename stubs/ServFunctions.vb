' Stands in for the host application's library Mellaria.SAF.ServFunctions: its shared service
' functions, reading the stand-in's SQLite database.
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

        ''' <summary>The code of the base currency in force on the date: the one whose BaseFrom is the
        ''' latest not after it.</summary>
        Public Function BaseCurrencyCode(ByVal SAFConnect As ISAFConnect, ByVal OnDate As Date) As String
            Return CStr(DirectCast(SAFConnect, SAFConnection).QueryValue(
                "SELECT Code FROM GRCurrency WHERE BaseFrom <= @p0 ORDER BY BaseFrom DESC LIMIT 1", OnDate))
        End Function

        ''' <summary>The employee linked to the connection's user, 0 when there is none.</summary>
        Public Function GetEmployeeID(ByVal SAFConnect As ISAFConnect) As Integer
            Return CInt(DirectCast(SAFConnect, SAFConnection).QueryValue(
                "SELECT IDEREmployee FROM SAFUser WHERE ID = @p0", SAFConnect.UserID))
        End Function

    End Module

End Namespace
