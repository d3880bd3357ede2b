' Stands in for the host application's library Mellaria.SAF.SAFTypeLibNET: the types that the
' plug-in receives from its host, with the members that the plug-in calls.
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.SAFTypeLibNET

    Public Enum SAFLanguageEnum
        safLngDefault = 0
        sSAFSecond = 1
        sSAFThird = 2
        safLng_UK = 3
        safLng_EE = 4
    End Enum

    ' The styles take the values of VB's MsgBoxStyle, so the two can be added together.
    Public Enum SAFMsgBoxStyle
        ssmbOKOnly = MsgBoxStyle.OkOnly
        ssmbYesNo = MsgBoxStyle.YesNo
        ssmbExclamation = MsgBoxStyle.Exclamation
        ssmbInformation = MsgBoxStyle.Information
        mSAFExclamation = MsgBoxStyle.Exclamation
        mSAFInformation = MsgBoxStyle.Information
    End Enum

    Public Enum SAFMsgBoxResult
        ssmrYes = MsgBoxResult.Yes
        ssmrNo = MsgBoxResult.No
    End Enum

    Public Enum enuSAFNotifies
        sSAFShowHTML = 0
        sSAFText = 1
        sSAFInit = 2
        sSAFMove = 3
    End Enum

    Public Enum SAFRecordSetType
        dbotStatic
        mSAFForwardOnly
        mSAFDynamic
    End Enum

    Public Enum SQLExecuteEnum
        sSAFExecute
    End Enum

    Public Enum LogActionEnum
        LogAdd
    End Enum

    Public Enum ISAFObjectAttributeEnum
        sSAFErrors
    End Enum

    Public Enum SAFServerAttributeEnum
        NoLicense = 1
        LinkConnection = 2
        sSAFLicInternal = 4
    End Enum

    ''' <summary>The host's side of a running plug-in: its message boxes and progress.</summary>
    Public Interface ISAFCallback
        Function MsgBox(ByVal ID As Integer, ByVal Prompt As String, ByVal Style As SAFMsgBoxStyle,
                        Optional ByVal Title As String = "", Optional ByVal HelpFile As String = "",
                        Optional ByVal Context As Integer = 0) As SAFMsgBoxResult
        ''' <summary>Returns False when the user cancelled.</summary>
        Function Notify(ByVal ID As Integer, ByVal Kind As enuSAFNotifies, ByVal Text As String,
                        Optional ByVal Value As Object = Nothing) As Boolean
    End Interface

    Public Interface ISAFApplication
        Function InitObject(ByVal Source As String, Optional ByVal Fields As String = "",
                            Optional ByVal Filter As String = "", Optional ByVal Order As String = "",
                            Optional ByVal RecordSetType As SAFRecordSetType = SAFRecordSetType.dbotStatic) As ISAFObject
        Function Translate(ByVal Text As String, ByVal FromLanguage As SAFLanguageEnum, ByVal ToLanguage As SAFLanguageEnum) As String
        Function newISAFParams() As ISAFParams
    End Interface

    Public Interface ISAFConnect
        ReadOnly Property Parent As ISAFApplication
        ReadOnly Property UserID As Integer
        Function GetUserOption(ByVal UserID As Integer, ByVal ObjectName As String, ByVal OptionName As String,
                               ByVal DefaultValue As Object, ByVal Reload As Boolean) As Object
        Sub ExecuteSQL(ByVal SQL As String, ByVal Mode As SQLExecuteEnum)
        Function GetAudit(ByVal UserID As Integer, ByVal AuditType As String, ByVal ObjectName As String,
                          ByVal DefaultValue As Integer, ByVal Mask As Integer) As Integer
        Sub WriteLog(ByVal Action As LogActionEnum, ByVal ObjectName As String, ByVal ObjectID As Object,
                     ByVal Text As String, ByVal Details As String, ByVal Level As Integer)
    End Interface

    Public Interface ISAFField
        ReadOnly Property Name As String
    End Interface

    Public Interface ISAFObject
        ReadOnly Property SAFConnect As ISAFConnect
        Property Field(ByVal Name As String) As Object
        Sub let_Field(ByVal Name As String, ByVal Value As Object)
        ReadOnly Property Fields As IEnumerable(Of ISAFField)
        ReadOnly Property Count As Integer
        Sub FirstRec()
        Sub NextRec()
        ReadOnly Property EOF As Boolean
        ReadOnly Property BOF As Boolean
        Sub AddNew()
        Sub Update()
        ReadOnly Property IsValid As Boolean
        ReadOnly Property Attributes(ByVal Kind As ISAFObjectAttributeEnum) As Object
        Function Execute(ByVal Name As String, ByVal Params As ISAFParams, ByVal Flags As Integer) As Object
    End Interface

End Namespace
