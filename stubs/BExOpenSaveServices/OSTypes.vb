' Stand-in for the open/save service's types (com.sap.bi.et.BExOpenSaveServices): provider interface, factory, results.
Option Strict On
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports com.sap.bi.et.common.BExObjects
Imports BExMsg = com.sap.bi.et.common.BExMsg

Namespace com.sap.bi.et.BExOpenSaveServices

    Public Enum OSDataProvType
        WebRFC
    End Enum

    Public Enum OSFolderView
        t_role
    End Enum

    ''' <summary>Open and save dialogs, history and folders for server objects.</summary>
    Public Interface IOSServicesProvider
        Property B4HANA() As Boolean
        Function GetHistory(ByVal iType As BExObjectType, ByRef eMessages As BExMsg.BExMessages) As OSHistory
        Function OpenObject(ByVal iType As BExObjectType, ByVal iTypes() As BExObjectType, _
                            ByVal iParent As Form, ByVal iTitle As String) As OSOpenResult
        Function SaveObjectAsNew(ByVal iType As BExObjectType, ByVal iTechName As String, ByVal iText As String, _
                                 ByVal iParent As Form, ByVal iTitle As String) As OSSaveAsNewResult
        Function CreateObjectRefInFolder(ByVal iType As BExObjectType, ByVal iTechName As String, ByVal iText As String, _
                                         ByVal iView As OSFolderView, ByVal iParent As Form, ByVal iTitle As String) As Boolean
        Function PostProcessSaveAsNew(ByVal iResult As OSSaveAsNewResult) As OSPostProcSaveAsNewResult
    End Interface

    Public Class OSServicesFactory
        Public Shared Function GetOpenSaveServicesProvider(ByVal iType As OSDataProvType) As IOSServicesProvider
            Return New OSServicesProvider
        End Function
    End Class

    Public Class OSObjectInfo
        Public ObjType As BExObjectType
        Public ObjKey As String
        Public ObjTechName As String
        Public ObjText As String
        ''' <summary>A query's or view's InfoProvider.</summary>
        Public AttributeKey As String
    End Class

    Public Class OSFolderInfo
        ''' <summary>The role's ID, "" for none.</summary>
        Public FolderID As String
        ''' <summary>"t_role" when a role was chosen, else "".</summary>
        Public FolderViewID As String
        Public FolderObjID As String
    End Class

    Public Class OSHistoryEntry
        Public ObjectInformation As OSObjectInfo
    End Class

    ''' <summary>History entries, newest first.</summary>
    Public Class OSHistory
        Inherits List(Of OSHistoryEntry)
    End Class

    Public Class OSOpenResult
        Public SelectedObjectInfo As OSObjectInfo
    End Class

    Public Class OSSaveAsNewResult
        Public ObjectInfo As New OSObjectInfo
        Public SelectedFolderInfo As New OSFolderInfo
        ''' <summary>True when an object of that type and name exists already.</summary>
        Public ObjectSelectedForOverwrite As Boolean
    End Class

    Public Class OSPostProcSaveAsNewResult
        Public HistoryEntryUpdated As Boolean
        Public FolderEntryUpdated As Boolean
    End Class

End Namespace
