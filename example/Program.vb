' The one short host program: it starts the bookings plug-in as the host application does, on the
' stand-in host's SQLite database, for user 1.
Imports Mellaria.SAF.SAFBookImpExpNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.SAFTypeLibNET

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: Example.exe <database file> types | import <bookings file> | export <booking id> <output file>")
            Return 1
        End If
        Dim plugin As ISAFPluginNET = New DefaultPlugin
        ' The connection opens the database file as user 1 and is disposed when the chosen command
        ' ends, so each handler call has to finish inside this block.
        Using connect As New SAFConnection(args(0), 1)
            Select Case args(1)
                Case "types"
                    For Each info As IPluginTypeInfoNET In plugin.PluginTypes()
                        ' Each plug-in type prints as one tab-separated line: class name, plug-in
                        ' type, its supported object types joined by commas, then its UK
                        ' description.
                        Console.WriteLine(info.ClassName & vbTab & info.PluginType.ToString() & vbTab &
                                          String.Join(",", info.SupportedSAFTypes) & vbTab & info.Description(SAFLanguageEnum.safLng_UK))
                    Next
                Case "import"
                    Dim handler As ISAFImportExportNET = plugin.CreatePlugin("BookImp", SAFLanguageEnum.safLng_UK)
                    ' The callback is set before the handler runs, so its prompts and progress
                    ' text reach the console.
                    handler.Callback = New ConsoleCallback
                    handler.ImportData(connect, args(2))
                Case "export"
                    ' CLng turns the booking argument into a number before any handler runs, so
                    ' text that is not a number throws here; "7" gives the filter "ID = 7".
                    Dim booking As ISAFObject = connect.Parent.InitObject("BPBooking", "", "ID = " & CLng(args(2)))
                    Dim handler As ISAFImportExportNET = plugin.CreatePlugin("BookExp", SAFLanguageEnum.safLng_UK)
                    handler.Callback = New ConsoleCallback
                    handler.ExportData(booking, args(2), args(3))
            End Select
        End Using
        Return 0
    End Function
End Module
