' Stands in for the host application's callback: its message boxes and progress, on the console.
Namespace Mellaria.SAF.SAFTypeLibNET

    Public Class ConsoleCallback
        Implements ISAFCallback

        ''' <summary>Prints the prompt; a Yes/No question is answered with y or n on standard input.</summary>
        Public Function MsgBox(ByVal ID As Integer, ByVal Prompt As String, ByVal Style As SAFMsgBoxStyle,
                               Optional ByVal Title As String = "", Optional ByVal HelpFile As String = "",
                               Optional ByVal Context As Integer = 0) As SAFMsgBoxResult Implements ISAFCallback.MsgBox
            Console.WriteLine(Prompt)
            If (Style And 15) <> SAFMsgBoxStyle.ssmbYesNo Then Return CType(MsgBoxResult.Ok, SAFMsgBoxResult)
            Console.Write("(y/n) ")
            Return If(LCase(Trim(Console.ReadLine())) = "y", SAFMsgBoxResult.ssmrYes, SAFMsgBoxResult.ssmrNo)
        End Function

        Public Function Notify(ByVal ID As Integer, ByVal Kind As enuSAFNotifies, ByVal Text As String,
                               Optional ByVal Value As Object = Nothing) As Boolean Implements ISAFCallback.Notify
            If Kind = enuSAFNotifies.sSAFText AndAlso Trim(Text) <> "" Then Console.WriteLine(Text)
            Return True
        End Function
    End Class

End Namespace
