Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>A callback that keeps every prompt and text and gives one answer to every question.</summary>
Public Class RecordingCallback
    Implements ISAFCallback

    ''' <summary>
    ''' Holds each MsgBox prompt in call order, so a test can check what a handler asked.
    ''' </summary>
    Public ReadOnly Prompts As New List(Of String)
    ''' <summary>
    ''' Every MsgBox call gets this answer; set it before the run to change the reply.
    ''' </summary>
    Public Answer As SAFMsgBoxResult = SAFMsgBoxResult.ssmrYes

    Public Function MsgBox(ByVal ID As Integer, ByVal Prompt As String, ByVal Style As SAFMsgBoxStyle,
                           Optional ByVal Title As String = "", Optional ByVal HelpFile As String = "",
                           Optional ByVal Context As Integer = 0) As SAFMsgBoxResult Implements ISAFCallback.MsgBox
        Prompts.Add(Prompt)
        Return Answer
    End Function

    Public Function Notify(ByVal ID As Integer, ByVal Kind As enuSAFNotifies, ByVal Text As String,
                           Optional ByVal Value As Object = Nothing) As Boolean Implements ISAFCallback.Notify
        ' Notifications are neither kept nor checked; each one returns True.
        Return True
    End Function
End Class

''' <summary>A fresh stand-in database in a folder of its own, for user 1, with a base currency,
''' the document options and a few registers.</summary>
Public Class TestHost
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temp folder gives each host its own database file, and Dispose
    ''' removes the folder.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Connect As SAFConnection

    ''' <summary>
    ''' Passing False leaves out the GRDocType option, so a test can run without it.
    ''' </summary>
    Public Sub New(Optional ByVal WithDocType As Boolean = True)
        ' The invariant culture makes numbers and dates format the same on any machine; the thread
        ' keeps it after the host is disposed.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Directory.CreateDirectory(Folder)
        ' The user ID 1 matches the SAFUser row and the option rows inserted below.
        Connect = New SAFConnection(Path.Combine(Folder, "host.db"), 1)
        Exec("INSERT INTO SAFUser VALUES (1, 'Test', 7)")
        Exec("INSERT INTO SAFUserOption VALUES (1, 'BDBookingO', 'GRDocSeries', '3')")
        If WithDocType Then Exec("INSERT INTO SAFUserOption VALUES (1, 'BDBookingO', 'GRDocType', '2')")
        ' EUR is the only row with BaseFrom set, and USD gives a second currency.
        Exec("INSERT INTO GRCurrency (ID, Code, DXCode, Name, BaseFrom) VALUES (1, 'EUR', 'EUR', 'Euro', '2000-01-01'), (2, 'USD', 'USD', 'Dollar', NULL)")
        Exec("INSERT INTO BRAccount (ID, Code, DXCode, Name) VALUES (11, '1000', '1000', 'Cash'), (12, '2000', '2000', 'Bank')")
        ' One article has an empty ExportCode and the other has 'X2', so both cases can be tested.
        Exec("INSERT INTO GRArticle (ID, Code, DXCode, ExportCode, Name) VALUES (21, 'A1', 'A1', '', 'Paper'), (22, 'A2', 'A2', 'X2', 'Ink')")
        Exec("INSERT INTO GRCompany (ID, Code, DXCode, Name) VALUES (31, 'C1', 'C1', 'Client')")
    End Sub

    Public Sub Exec(ByVal SQL As String)
        Connect.ExecuteSQL(SQL, SQLExecuteEnum.sSAFExecute)
    End Sub

    ''' <summary>The rows of a query, each as its values joined with "|".</summary>
    Public Function Rows(ByVal SQL As String) As List(Of String)
        Dim result As New List(Of String)
        Dim o As ISAFObject = Connect.Parent.InitObject(SQL)
        ' NextRec moves to the next row, and without it the loop would never reach EOF.
        Do Until o.EOF
            ' Each field is read by name and converted with the invariant culture, so a row of 1
            ' and 'EUR' gives "1|EUR".
            result.Add(String.Join("|", o.Fields.Select(Function(f) Convert.ToString(o.Field(f.Name), CultureInfo.InvariantCulture))))
            o.NextRec()
        Loop
        Return result
    End Function

    ''' <summary>Writes the lines to a file in the folder, each ended by CRLF.</summary>
    Public Function WriteFile(ByVal Name As String, ParamArray Lines() As String) As String
        Dim file As String = Path.Combine(Folder, Name)
        ' A final CRLF ends the last line like the others, so "a","b" is written as "a" CRLF "b"
        ' CRLF.
        IO.File.WriteAllText(file, String.Join(vbCrLf, Lines) & vbCrLf)
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed first, and then the folder is deleted together with the
        ' database and every written file.
        Connect.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
