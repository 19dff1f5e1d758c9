' Stand-in for the open/save service's provider (com.sap.bi.et.BExOpenSaveServices): dialogs, history and role folders over the stand-in server's state.
Option Strict On
Imports System.Windows.Forms
Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.Communication
Imports BExMsg = com.sap.bi.et.common.BExMsg

Namespace com.sap.bi.et.BExOpenSaveServices

    Public Class OSServicesProvider
        Implements IOSServicesProvider

        ''' <summary>Which folder tree to read; the stand-in server has one.</summary>
        Public Property B4HANA() As Boolean Implements IOSServicesProvider.B4HANA

        ''' <summary>The server history entries of that type, newest first.</summary>
        Public Function GetHistory(ByVal iType As BExObjectType, ByRef eMessages As BExMsg.BExMessages) As OSHistory _
                Implements IOSServicesProvider.GetHistory
            Dim lType As String = BExObjectConversions.ObjType2ObjTypeString(iType)
            Dim lHistory As New OSHistory
            For Each lObj As StandInObject In StandInServer.Current.History
                If lObj.ObjType = lType Then
                    Dim lEntry As New OSHistoryEntry
                    lEntry.ObjectInformation = ToInfo(lObj)
                    lHistory.Add(lEntry)
                End If
            Next
            Return lHistory
        End Function

        ''' <summary>Lists the objects of iType (or of all iTypes, the first of iType preselected); the one chosen
        ''' with OK enters the history and is returned. Cancel or no selection gives Nothing.</summary>
        Public Function OpenObject(ByVal iType As BExObjectType, ByVal iTypes() As BExObjectType, _
                                   ByVal iParent As Form, ByVal iTitle As String) As OSOpenResult _
                Implements IOSServicesProvider.OpenObject
            Dim lServer As StandInServer = StandInServer.Current
            Dim lTypes() As BExObjectType = If(iTypes Is Nothing OrElse iTypes.Length = 0, New BExObjectType() {iType}, iTypes)
            Dim lChosen As StandInObject
            Using lForm As New OSDialog("OSOpenDialog", iTitle, "Open")
                Dim lList As New ListView
                lList.Name = "lstObjects"
                lList.View = View.Details
                lList.FullRowSelect = True
                lList.MultiSelect = False
                lList.HideSelection = False
                lList.Columns.Add("Technical name", 150)
                lList.Columns.Add("Text", 200)
                lList.Columns.Add("Type", 46)
                Dim lDefault As ListViewItem = Nothing
                For Each lType As BExObjectType In lTypes
                    For Each lObj As StandInObject In lServer.ObjectsOfType(BExObjectConversions.ObjType2ObjTypeString(lType))
                        Dim lItem As ListViewItem = lList.Items.Add(lObj.TechName)
                        lItem.SubItems.Add(lObj.Text)
                        lItem.SubItems.Add(lObj.ObjType)
                        lItem.Tag = lObj
                        If lDefault Is Nothing AndAlso lType = iType Then lDefault = lItem
                    Next
                Next
                If lDefault IsNot Nothing Then lDefault.Selected = True
                lForm.AddRow("Objects", lList, 240)
                If Not lForm.Ask(iParent) OrElse lList.SelectedItems.Count = 0 Then Return Nothing
                lChosen = CType(lList.SelectedItems(0).Tag, StandInObject)
            End Using
            PutInHistory(lServer, lChosen)
            Dim lResult As New OSOpenResult
            lResult.SelectedObjectInfo = ToInfo(lChosen)
            Return lResult
        End Function

        ''' <summary>Asks for technical name, text and role. OK gives the result (name upper-cased, overwrite when
        ''' the server has the name); nothing is stored. Cancel or an empty name gives Nothing.</summary>
        Public Function SaveObjectAsNew(ByVal iType As BExObjectType, ByVal iTechName As String, ByVal iText As String, _
                                        ByVal iParent As Form, ByVal iTitle As String) As OSSaveAsNewResult _
                Implements IOSServicesProvider.SaveObjectAsNew
            Dim lServer As StandInServer = StandInServer.Current
            Using lForm As New OSDialog("OSSaveDialog", iTitle, "Save As")
                Dim lName As New TextBox
                lName.Name = "txtTechName"
                lName.Text = iTechName
                Dim lText As New TextBox
                lText.Name = "txtText"
                lText.Text = iText
                Dim lRole As ComboBox = RoleBox(lServer, True)
                lForm.AddRow("Technical name", lName, 20)
                lForm.AddRow("Text", lText, 20)
                lForm.AddRow("Role", lRole, 21)
                If Not lForm.Ask(iParent) OrElse lName.Text.Trim() = "" Then Return Nothing
                Dim lResult As New OSSaveAsNewResult
                With lResult.ObjectInfo
                    .ObjType = iType
                    .ObjTechName = lName.Text.Trim().ToUpperInvariant()
                    .ObjKey = .ObjTechName
                    .ObjText = lText.Text
                End With
                With lResult.SelectedFolderInfo
                    .FolderID = lRole.Text
                    .FolderViewID = If(.FolderID = "", "", OSFolderView.t_role.ToString())
                    .FolderObjID = ""
                End With
                lResult.ObjectSelectedForOverwrite = lServer.Find(BExObjectConversions.ObjType2ObjTypeString(iType), _
                                                                  lResult.ObjectInfo.ObjTechName) IsNot Nothing
                Return lResult
            End Using
        End Function

        ''' <summary>Asks for a role and adds a reference to the object to it: True; Cancel gives False.
        ''' An object the server does not know throws.</summary>
        Public Function CreateObjectRefInFolder(ByVal iType As BExObjectType, ByVal iTechName As String, ByVal iText As String, _
                                                ByVal iView As OSFolderView, ByVal iParent As Form, ByVal iTitle As String) As Boolean _
                Implements IOSServicesProvider.CreateObjectRefInFolder
            Dim lServer As StandInServer = StandInServer.Current
            Dim lObj As StandInObject = lServer.Find(BExObjectConversions.ObjType2ObjTypeString(iType), iTechName)
            If lObj Is Nothing Then
                Throw New ArgumentException("Object " & BExObjectConversions.ObjType2ObjTypeString(iType) & " " & iTechName & " does not exist.")
            End If
            Using lForm As New OSDialog("OSPublishDialog", iTitle, "Publish in Role")
                Dim lLabel As New Label
                lLabel.Name = "lblObject"
                lLabel.Text = lObj.TechName & "   " & iText
                Dim lRole As ComboBox = RoleBox(lServer, False)
                lForm.AddRow("Object", lLabel, 16)
                lForm.AddRow("Role", lRole, 21)
                If Not lForm.Ask(iParent) OrElse lRole.Text = "" Then Return False
                lServer.AddToRole(lServer.FindRole(lRole.Text), lObj)
                StandInServer.Log("open/save: " & lObj.ObjType & " " & lObj.TechName & " published in role " & lRole.Text)
                Return True
            End Using
        End Function

        ''' <summary>Puts the saved object at the head of the history and into the chosen role, and says which
        ''' it updated; an object the server does not know updates nothing.</summary>
        Public Function PostProcessSaveAsNew(ByVal iResult As OSSaveAsNewResult) As OSPostProcSaveAsNewResult _
                Implements IOSServicesProvider.PostProcessSaveAsNew
            Dim lServer As StandInServer = StandInServer.Current
            Dim lResult As New OSPostProcSaveAsNewResult
            Dim lType As String = BExObjectConversions.ObjType2ObjTypeString(iResult.ObjectInfo.ObjType)
            Dim lObj As StandInObject = lServer.Find(lType, iResult.ObjectInfo.ObjTechName)
            If lObj Is Nothing Then
                StandInServer.Log("open/save: " & lType & " " & iResult.ObjectInfo.ObjTechName & " not on the server, nothing updated")
                Return lResult
            End If
            PutInHistory(lServer, lObj)
            lResult.HistoryEntryUpdated = True
            Dim lLog As String = "open/save: " & lType & " " & lObj.TechName & " put at the head of the history"
            Dim lRole As StandInRole = lServer.FindRole(iResult.SelectedFolderInfo.FolderID)
            If lRole IsNot Nothing Then
                lServer.AddToRole(lRole, lObj)
                lResult.FolderEntryUpdated = True
                lLog &= " and into role " & lRole.ID
            End If
            StandInServer.Log(lLog)
            Return lResult
        End Function

        Private Shared Function ToInfo(ByVal iObj As StandInObject) As OSObjectInfo
            Dim lInfo As New OSObjectInfo
            lInfo.ObjType = BExObjectConversions.ObjTypeString2ObjectType(iObj.ObjType)
            lInfo.ObjKey = iObj.TechName
            lInfo.ObjTechName = iObj.TechName
            lInfo.ObjText = iObj.Text
            lInfo.AttributeKey = iObj.Attribute
            Return lInfo
        End Function

        ''' <summary>A drop-down list of the role IDs, first entry selected; with iNone an empty entry first.</summary>
        Private Shared Function RoleBox(ByVal iServer As StandInServer, ByVal iNone As Boolean) As ComboBox
            Dim lBox As New ComboBox
            lBox.Name = "cmbRole"
            lBox.DropDownStyle = ComboBoxStyle.DropDownList
            If iNone Then lBox.Items.Add("")
            For Each lRole As StandInRole In iServer.Roles
                lBox.Items.Add(lRole.ID)
            Next
            If lBox.Items.Count > 0 Then lBox.SelectedIndex = 0
            Return lBox
        End Function

        Private Shared Sub PutInHistory(ByVal iServer As StandInServer, ByVal iObj As StandInObject)
            iServer.History.Remove(iObj)
            iServer.History.Insert(0, iObj)
        End Sub

    End Class

End Namespace
