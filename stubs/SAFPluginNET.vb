' Stands in for the host application's library Mellaria.SAF.SAFPluginNET: the interfaces through
' which the host lists and calls its import and export plug-ins.
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.SAFPluginNET

    Public Enum SAFPluginTypeEnum
        safPTImportExport
        safPTExport
    End Enum

    Public Interface ISAFImportExportNET
        WriteOnly Property Callback As ISAFCallback
        ReadOnly Property ImportFileMask As String
        Property Properties As ISAFParams
        Property IsNETPlugin As Boolean
        Property Mode As String
        Function ImportData(ByVal SAFConnect As ISAFConnect, ByVal FileName As String) As Object
        Function ExportData(ByVal SAFObject As ISAFObject, ByVal Selection As Object, ByVal FileName As String) As Object
        Function SetOptions(ByVal SAFObject As ISAFObject, ByVal Selection As Object) As Boolean
    End Interface

    Public Interface IPluginTypeInfoNET
        Property ClassName As String
        Property ClassToReplace As String
        Property PluginType As SAFPluginTypeEnum
        Property SupportedSAFTypes As HashSet(Of String)
        Property Description As Dictionary(Of SAFLanguageEnum, String)
    End Interface

    Public Class PluginTypeInfoNET
        Implements IPluginTypeInfoNET
        Public Property ClassName As String Implements IPluginTypeInfoNET.ClassName
        Public Property ClassToReplace As String Implements IPluginTypeInfoNET.ClassToReplace
        Public Property PluginType As SAFPluginTypeEnum Implements IPluginTypeInfoNET.PluginType
        Public Property SupportedSAFTypes As HashSet(Of String) Implements IPluginTypeInfoNET.SupportedSAFTypes
        Public Property Description As Dictionary(Of SAFLanguageEnum, String) Implements IPluginTypeInfoNET.Description
    End Class

    Public Interface ISAFPluginNET
        Function CreatePlugin(ByVal Name As String, Optional ByVal Language As SAFLanguageEnum = SAFLanguageEnum.safLngDefault) As ISAFImportExportNET
        Function PluginTypes() As HashSet(Of IPluginTypeInfoNET)
    End Interface

End Namespace
