Imports System.IO
Imports Xunit
Imports Mellaria.SAF.SAFBookImpExpNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.SAFTypeLibNET

Public Class ExportTests

    ''' <summary>
    ''' Column prefix shared by the tests' row inserts; callers append one or more value tuples
    ''' after VALUES.
    ''' </summary>
    Private Const Columns As String = "INSERT INTO BPBookingRow (IDBPBooking, DealDate, SourceDocNo, IDGRCurrency, Description, Amount, AmountBase, AmountRef, Quantity, IDGRArticle, IDD_Account, IDC_Account) VALUES "

    ''' <summary>Exports booking 1, in the given currency mode and with the given selection, to out.txt; gives the file's lines, or Nothing where there is none.</summary>
    Private Shared Function Export(ByVal Host As TestHost, ByVal Callback As RecordingCallback, Optional ByVal CurrencyMode As String = "B",
                                   Optional ByVal Selection As Object = 1) As String()
        ' Each call adds booking 1 with the given currency mode, so rows inserted with IDBPBooking
        ' 1 belong to the booking being exported.
        Host.Exec("INSERT INTO BPBooking VALUES (1, '" & CurrencyMode & "')")
        Dim file As String = Path.Combine(Host.Folder, "out.txt")
        Dim handler As ISAFImportExportNET = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin("BookExp")
        handler.Callback = Callback
        ' The exported object is booking 1 read from BPBooking, and Selection goes to the handler
        ' unchanged.
        handler.ExportData(Host.Connect.Parent.InitObject("BPBooking", "", "ID = 1"), Selection, file)
        If Not IO.File.Exists(file) Then Return Nothing
        ' Splitting on CrLf gives one trailing empty element when the file ends with a line break,
        ' and {""} for an empty file.
        Return Split(IO.File.ReadAllText(file), vbCrLf)
    End Function

    <Fact>
    Public Sub RowsGroupIntoLinesUnderAHeader()
        Using host As New TestHost
            host.Exec(Columns & "(1, '2026-01-15 00:00:00', 'D1', 1, 'Say ""hi""', 10.5, 10.5, 10, 1, 21, 11, 12)," &
                                "(1, '2026-01-15 00:00:00', 'D1', 1, 'Say ""hi""', 2.25, 2.25, 2, 2, 21, 11, 12)," &
                                "(1, '2026-01-16 00:00:00', 'D2', 1, 'Ink', 7, 7, 7, 1, 22, 12, 11)," &
                                "(2, '2026-01-16 00:00:00', 'D9', 1, 'Other booking', 1, 1, 1, 1, 22, 12, 11)")
            Dim callback As New RecordingCallback

            ' Only the rows of booking 1 are exported; the row with IDBPBooking 2 must not appear.
            Dim lines As String() = Export(host, callback)

            Assert.Equal({"Export finished"}, callback.Prompts)
            Assert.Equal(4, lines.Length)
            Assert.StartsWith("DealDate;SourceDocNo;Currency;Description;Amount;AmountBase;AmountRef;Quantity;Article;D_GRCompany;C_GRCompany;D_Account;C_Account;Worker;GBREGISTER1;", lines(0))
            ' The two D1 rows on the same date merge into one line: Amount 10.5 + 2.25 = 12.75,
            ' AmountRef 10 + 2 = 12.00 and Quantity 1 + 2 = 3.00. The quotes in the description
            ' are doubled, article 21 becomes "A1", accounts 11 and 12 become "1000" and "2000",
            ' and 22 empty columns follow.
            Assert.Equal("01/15/2026;""D1"";""EUR"";""Say """"hi"""""";12.75;12.75;12.00;3.00;""A1"";;;""1000"";""2000""" & New String(";"c, 22), lines(1))
            Assert.Equal("01/16/2026;""D2"";""EUR"";""Ink"";7.00;7.00;7.00;1.00;""X2"";;;""2000"";""1000""" & New String(";"c, 22), lines(2))
            ' The fourth element is empty because the last line ends with CrLf.
            Assert.Equal("", lines(3))
        End Using
    End Sub

    <Fact>
    Public Sub ABookingWithNoRowsWritesNoFile()
        Using host As New TestHost
            Dim callback As New RecordingCallback

            ' With no rows, the only prompt is the no-data message and no file is created.
            Assert.Null(Export(host, callback))
            Assert.Equal({"Report has no data."}, callback.Prompts)
        End Using
    End Sub

    <Fact>
    Public Sub AReferenceCurrencyBookingAnsweredNoWritesNoFile()
        Using host As New TestHost
            host.Exec(Columns & "(1, '2026-01-15 00:00:00', 'D1', 1, 'Paper', 10, 10, 10, 1, 21, 11, 12)")
            ' Answering No to the reference-currency question must stop the export before any file
            ' is written.
            Dim callback As New RecordingCallback With {.Answer = SAFMsgBoxResult.ssmrNo}

            Assert.Null(Export(host, callback, "R"))
            Assert.Equal({"Report is calculated in reference currency. Are you sure?"}, callback.Prompts)
        End Using
    End Sub

    <Fact>
    Public Sub AFirstRowWithoutDealDateGivesTheDateMessage()
        Using host As New TestHost
            host.Exec(Columns & "(1, NULL, 'D1', 1, 'Paper', 10, 10, 10, 1, 21, 11, 12)")
            Dim callback As New RecordingCallback

            ' A file is still created but stays empty, so Split gives {""}; the date message is
            ' the first prompt.
            Assert.Equal({""}, Export(host, callback))
            Assert.Equal("Docdate or/and dealdate is missing!", callback.Prompts(0))
        End Using
    End Sub

    <Fact>
    Public Sub ASelectionThatIsNoNumberIsReportedAndLogged()
        Using host As New TestHost
            Dim callback As New RecordingCallback

            ' The selection "one" is not a number, so the export fails; the helper's result is
            ' ignored because only the prompt and the log matter.
            Export(host, callback, Selection:="one")

            Assert.StartsWith("Export failed" & vbCrLf, callback.Prompts.Single())
            ' The error log is the target path with ".err" appended.
            Assert.Contains("Export failed", IO.File.ReadAllText(Path.Combine(host.Folder, "out.txt.err")))
        End Using
    End Sub

    <Fact>
    Public Sub ATargetThatCannotBeOpenedIsLogged()
        Using host As New TestHost
            host.Exec(Columns & "(1, '2026-01-15 00:00:00', 'D1', 1, 'Paper', 10, 10, 10, 1, 21, 11, 12)")
            ' A directory named out.txt makes the target file impossible to open.
            Directory.CreateDirectory(Path.Combine(host.Folder, "out.txt"))

            ' With no callback the failure can show only in the .err log, so the export must run
            ' without one.
            Export(host, Nothing)

            Assert.Contains("****** Errors", IO.File.ReadAllText(Path.Combine(host.Folder, "out.txt.err")))
        End Using
    End Sub

    <Fact>
    Public Sub AnExportedFileImportsBack()
        Using host As New TestHost
            host.Exec(Columns & "(1, '2026-01-15 00:00:00', 'D1', 1, 'Paper', 10.5, 10.5, 10, 1, 21, 11, 12)," &
                                "(1, '2026-01-16 00:00:00', 'D2', 1, 'Cash', 4, 4, 4, 2, NULL, 12, 11)")
            ' Booking 1 is exported to out.txt first; that file is then imported back.
            Export(host, New RecordingCallback)
            Dim callback As New RecordingCallback

            Dim handler As ISAFImportExportNET = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin("BookImp")
            handler.Callback = callback
            handler.ImportData(host.Connect, Path.Combine(host.Folder, "out.txt"))

            Assert.Equal({"Import finished"}, callback.Prompts)
            ' Each exported line comes back as its own document, and currency "EUR" maps back to
            ' currency ID 1.
            Assert.Equal({"D1|01/15/2026 00:00:00|Paper|1", "D2|01/16/2026 00:00:00|Cash|1"},
                         host.Rows("SELECT SourceDocNo, DealDate, Description, IDGRCurrency FROM BDBookingO ORDER BY ID"))
            ' Amount keeps 10.5 while AmountRef stays 10, and the NULL article of the second row
            ' stays empty after the round trip.
            Assert.Equal({"1|10.5|10|1|21|11|12", "2|4|4|2||12|11"},
                         host.Rows("SELECT IDBDBookingO, Amount, AmountRef, Quantity, IDGRArticle, IDD_Account, IDC_Account FROM BDBookingORow ORDER BY ID"))
        End Using
    End Sub

End Class
