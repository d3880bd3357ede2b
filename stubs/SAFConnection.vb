' Stands in for the host application's connection (Mellaria.SAF.SAFTypeLibNET): its database
' objects over an SQLite file, through Mono.Data.Sqlite, so that the plug-in's own SQL runs.
Imports System.Linq
Imports Mono.Data.Sqlite
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions

Namespace Mellaria.SAF.SAFTypeLibNET

    Public Class SAFConnection
        Implements ISAFConnect, ISAFApplication, IDisposable

        Private ReadOnly mDb As SqliteConnection
        Private ReadOnly mUserID As Integer

        ''' <summary>Opens the database file for the user; a database with no tables gets schema.sql.</summary>
        Public Sub New(ByVal DatabaseFile As String, ByVal UserID As Integer)
            mDb = New SqliteConnection("Data Source=" & DatabaseFile)
            mDb.Open()
            mUserID = UserID
            If CLng(QueryValue("SELECT count(*) FROM sqlite_master WHERE type = 'table'")) = 0 Then
                Using schema As New IO.StreamReader(GetType(SAFConnection).Assembly.GetManifestResourceStream("schema.sql"))
                    ExecuteSQL(schema.ReadToEnd(), SQLExecuteEnum.sSAFExecute)
                End Using
            End If
        End Sub

        Friend Function Command(ByVal SQL As String, ParamArray Values() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(SQL, mDb)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>The first value of the query's first row; Nothing where there is no row or the value is NULL.</summary>
        Friend Function QueryValue(ByVal SQL As String, ParamArray Values() As Object) As Object
            Using cmd As SqliteCommand = Command(SQL, Values)
                Dim v As Object = cmd.ExecuteScalar()
                Return If(IsDBNull(v), Nothing, v)
            End Using
        End Function

        Public ReadOnly Property Parent As ISAFApplication Implements ISAFConnect.Parent
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property UserID As Integer Implements ISAFConnect.UserID
            Get
                Return mUserID
            End Get
        End Property

        Public Function GetUserOption(ByVal UserID As Integer, ByVal ObjectName As String, ByVal OptionName As String,
                                      ByVal DefaultValue As Object, ByVal Reload As Boolean) As Object Implements ISAFConnect.GetUserOption
            Dim v As Object = QueryValue("SELECT Value FROM SAFUserOption WHERE IDSAFUser = @p0 AND ObjectName = @p1 AND OptionName = @p2",
                                         UserID, ObjectName, OptionName)
            Return If(v, DefaultValue)
        End Function

        Public Sub ExecuteSQL(ByVal SQL As String, ByVal Mode As SQLExecuteEnum) Implements ISAFConnect.ExecuteSQL
            Using cmd As SqliteCommand = Command(SQL)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>The audit flags set for the user, object type and name, masked; DefaultValue when none are set.</summary>
        Public Function GetAudit(ByVal UserID As Integer, ByVal AuditType As String, ByVal ObjectName As String,
                                 ByVal DefaultValue As Integer, ByVal Mask As Integer) As Integer Implements ISAFConnect.GetAudit
            Dim v As Object = QueryValue("SELECT Flags FROM SAFAudit WHERE IDSAFUser = @p0 AND AuditType = @p1 AND ObjectName = @p2",
                                         UserID, AuditType, ObjectName)
            Return If(v Is Nothing, DefaultValue, CInt(v) And Mask)
        End Function

        Public Sub WriteLog(ByVal Action As LogActionEnum, ByVal ObjectName As String, ByVal ObjectID As Object,
                            ByVal Text As String, ByVal Details As String, ByVal Level As Integer) Implements ISAFConnect.WriteLog
            Using cmd As SqliteCommand = Command("INSERT INTO SAFLog (LogDate, IDSAFUser, Action, ObjectName, ObjectID, Text) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                                 Now, mUserID, CInt(Action), ObjectName, ObjectID, Text)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function InitObject(ByVal Source As String, Optional ByVal Fields As String = "",
                                   Optional ByVal Filter As String = "", Optional ByVal Order As String = "",
                                   Optional ByVal RecordSetType As SAFRecordSetType = SAFRecordSetType.dbotStatic) As ISAFObject Implements ISAFApplication.InitObject
            Return New SAFRecordSet(Me, Source, Fields, Filter, Order)
        End Function

        ''' <summary>There is no host dictionary here: the text comes back as it is.</summary>
        Public Function Translate(ByVal Text As String, ByVal FromLanguage As SAFLanguageEnum, ByVal ToLanguage As SAFLanguageEnum) As String Implements ISAFApplication.Translate
            Return Text
        End Function

        Public Function newISAFParams() As ISAFParams Implements ISAFApplication.newISAFParams
            Return CreateParams()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mDb.Dispose()
        End Sub
    End Class

    Public Class SAFField
        Implements ISAFField
        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
        Public ReadOnly Property Name As String Implements ISAFField.Name
    End Class

    ''' <summary>The rows of a SELECT, or of a table read with a filter and an order, in order. A
    ''' table's object also adds rows: AddNew, the fields, then Update.</summary>
    Public Class SAFRecordSet
        Implements ISAFObject

        Private ReadOnly mConnect As SAFConnection
        Private ReadOnly mTable As String
        Private ReadOnly mFieldList As String
        Private ReadOnly mNames As New List(Of String)
        Private ReadOnly mRows As New List(Of Object())
        Private mPos As Integer
        Private mNew As Dictionary(Of String, Object)
        Private mErrors As String = ""
        Private mLogging As Boolean = True

        Friend Sub New(ByVal Connect As SAFConnection, ByVal Source As String, ByVal Fields As String, ByVal Filter As String, ByVal Order As String)
            mConnect = Connect
            If Source.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                Load(Source)
            Else
                mTable = Source
                mFieldList = If(Fields = "", "*", Fields)
                Load("SELECT " & mFieldList & " FROM " & Source & If(Filter = "", "", " WHERE " & Filter) & If(Order = "", "", " ORDER BY " & Order))
            End If
        End Sub

        Private Sub Load(ByVal SQL As String, ParamArray Values() As Object)
            Using cmd As SqliteCommand = mConnect.Command(SQL, Values), r As SqliteDataReader = cmd.ExecuteReader()
                mNames.Clear()
                For i As Integer = 0 To r.FieldCount - 1
                    mNames.Add(r.GetName(i))
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    mRows.Add(row)
                End While
            End Using
        End Sub

        Private Function Index(ByVal Name As String) As Integer
            Dim i As Integer = mNames.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New ArgumentException("No field " & Name)
            Return i
        End Function

        Public ReadOnly Property SAFConnect As ISAFConnect Implements ISAFObject.SAFConnect
            Get
                Return mConnect
            End Get
        End Property

        ''' <summary>Reads the current row (DBNull for NULL); after AddNew, sets a field of the new row.</summary>
        Public Property Field(ByVal Name As String) As Object Implements ISAFObject.Field
            Get
                Return mRows(mPos)(Index(Name))
            End Get
            Set(ByVal value As Object)
                mNew(Name) = value
            End Set
        End Property

        Public Sub let_Field(ByVal Name As String, ByVal Value As Object) Implements ISAFObject.let_Field
            Field(Name) = Value
        End Sub

        Public ReadOnly Property Fields As IEnumerable(Of ISAFField) Implements ISAFObject.Fields
            Get
                Return mNames.Select(Function(n) CType(New SAFField(n), ISAFField)).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ISAFObject.Count
            Get
                Return mRows.Count
            End Get
        End Property

        Public Sub FirstRec() Implements ISAFObject.FirstRec
            mPos = 0
        End Sub

        Public Sub NextRec() Implements ISAFObject.NextRec
            mPos += 1
        End Sub

        Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
            Get
                Return mPos >= mRows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements ISAFObject.BOF
            Get
                Return mRows.Count = 0
            End Get
        End Property

        Public Sub AddNew() Implements ISAFObject.AddNew
            mNew = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>Inserts the new row and stands on it; a failed insert leaves IsValid False and the
        ''' database's message in Attributes(sSAFErrors).</summary>
        Public Sub Update() Implements ISAFObject.Update
            Dim names As List(Of String) = mNew.Keys.ToList()
            mErrors = ""
            Try
                Using cmd As SqliteCommand = mConnect.Command("INSERT INTO " & mTable & " (" & String.Join(", ", names) & ") VALUES (" &
                                                              String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")", mNew.Values.ToArray())
                    cmd.ExecuteNonQuery()
                End Using
                Dim id As Object = mConnect.QueryValue("SELECT last_insert_rowid()")
                Load("SELECT " & mFieldList & " FROM " & mTable & " WHERE rowid = @p0", id)
                mPos = mRows.Count - 1
                If mLogging Then mConnect.WriteLog(LogActionEnum.LogAdd, mTable, id, mTable & " Added ID:" & CStr(id), "", 0)
            Catch ex As SqliteException
                mErrors = ex.Message
            End Try
            mNew = Nothing
        End Sub

        Public ReadOnly Property IsValid As Boolean Implements ISAFObject.IsValid
            Get
                Return mErrors = ""
            End Get
        End Property

        Public ReadOnly Property Attributes(ByVal Kind As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
            Get
                Return mErrors
            End Get
        End Property

        ''' <summary>DisableLogging and EnableLogging turn this object's own log rows off and on. Other
        ''' names, such as AfterUpdate, are the host's own document logic, which is not rebuilt here.</summary>
        Public Function Execute(ByVal Name As String, ByVal Params As ISAFParams, ByVal Flags As Integer) As Object Implements ISAFObject.Execute
            If Name = "DisableLogging" Then mLogging = False
            If Name = "EnableLogging" Then mLogging = True
            Return Nothing
        End Function
    End Class

End Namespace
