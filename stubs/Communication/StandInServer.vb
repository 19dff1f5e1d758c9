' Stand-in: the backend server is not here. This is a small in-process server whose state lives in
' memory, seeded at log-on from the XML data file StandInServer.xml beside this assembly (or the
' file named by the environment variable WAD_STANDIN_SERVER). The RFC proxies and the open/save
' service stand-in work on this state.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace com.sap.bi.et.Communication

    ''' <summary>One object held by the server: a query, view, InfoCube, web item, template ...</summary>
    Public Class StandInObject
        ''' <summary>Type string, as BExObjectConversions.ObjType2ObjTypeString gives it ("HT", "QU" ...).</summary>
        Public ObjType As String
        Public TechName As String
        Public Text As String
        ''' <summary>A query's or view's InfoProvider, a web item's class.</summary>
        Public Attribute As String
        ''' <summary>A template's HTML/XML text.</summary>
        Public Html As String
        Public ItemLib As Boolean
    End Class

    ''' <summary>A role: a folder that holds references to objects.</summary>
    Public Class StandInRole
        Public ID As String
        Public Text As String
        Public Entries As New List(Of StandInObject)
    End Class

    Public Class StandInServer
        Public Const cSeedVariable As String = "WAD_STANDIN_SERVER"

        Private Shared sCurrent As StandInServer

        Public SystemName As String
        Public LogSystemName As String
        Public ServerVersion As String
        Public User As String
        Public Objects As New List(Of StandInObject)
        Public Roles As New List(Of StandInRole)
        ''' <summary>Open history, newest first.</summary>
        Public History As New List(Of StandInObject)
        ''' <summary>Held locks: key from LockKey, value the user holding it.</summary>
        Private Locks As New Dictionary(Of String, String)

        ''' <summary>The connected server; throws before log-on, as a call to an unconnected system fails.</summary>
        Public Shared ReadOnly Property Current() As StandInServer
            Get
                If sCurrent Is Nothing Then Throw New InvalidOperationException("Not connected to a BW system.")
                Return sCurrent
            End Get
        End Property

        Public Shared ReadOnly Property IsConnected() As Boolean
            Get
                Return sCurrent IsNot Nothing
            End Get
        End Property

        ''' <summary>Connects: loads the seed file into a fresh state.</summary>
        Public Shared Function Connect() As StandInServer
            Dim lFile As String = Environment.GetEnvironmentVariable(cSeedVariable)
            If String.IsNullOrEmpty(lFile) Then
                lFile = Path.Combine(Path.GetDirectoryName(GetType(StandInServer).Assembly.Location), "StandInServer.xml")
            End If
            sCurrent = Load(lFile)
            Return sCurrent
        End Function

        ''' <summary>Drops the connection and its state.</summary>
        Public Shared Sub Disconnect()
            sCurrent = Nothing
        End Sub

        Private Shared Function Load(ByVal iFile As String) As StandInServer
            Dim lDoc As New XmlDocument
            lDoc.Load(iFile)
            Dim lRoot As XmlElement = lDoc.DocumentElement
            Dim lServer As New StandInServer
            lServer.SystemName = lRoot.GetAttribute("system")
            lServer.LogSystemName = lRoot.GetAttribute("logsystem")
            lServer.ServerVersion = lRoot.GetAttribute("version")
            lServer.User = lRoot.GetAttribute("user")
            For Each lEl As XmlElement In lRoot.SelectNodes("object")
                Dim lObj As New StandInObject
                lObj.ObjType = lEl.GetAttribute("type")
                lObj.TechName = lEl.GetAttribute("name")
                lObj.Text = lEl.GetAttribute("text")
                lObj.Attribute = lEl.GetAttribute("attribute")
                lObj.ItemLib = lEl.GetAttribute("itemlib") = "X"
                lObj.Html = lEl.InnerText.Trim()
                lServer.Objects.Add(lObj)
            Next
            For Each lEl As XmlElement In lRoot.SelectNodes("role")
                Dim lRole As New StandInRole
                lRole.ID = lEl.GetAttribute("name")
                lRole.Text = lEl.GetAttribute("text")
                For Each lEntry As XmlElement In lEl.SelectNodes("entry")
                    Dim lObj As StandInObject = lServer.Find(lEntry.GetAttribute("type"), lEntry.GetAttribute("name"))
                    If lObj IsNot Nothing Then lRole.Entries.Add(lObj)
                Next
                lServer.Roles.Add(lRole)
            Next
            For Each lEl As XmlElement In lRoot.SelectNodes("history")
                Dim lObj As StandInObject = lServer.Find(lEl.GetAttribute("type"), lEl.GetAttribute("name"))
                If lObj IsNot Nothing Then lServer.History.Add(lObj)
            Next
            For Each lEl As XmlElement In lRoot.SelectNodes("lock")
                lServer.Locks(LockKey(lEl.GetAttribute("type"), lEl.GetAttribute("name"))) = lEl.GetAttribute("user")
            Next
            Return lServer
        End Function

        ''' <summary>The object of that type string and technical name, Nothing when the server has none.</summary>
        Public Function Find(ByVal iObjType As String, ByVal iTechName As String) As StandInObject
            For Each lObj As StandInObject In Objects
                If lObj.ObjType = iObjType AndAlso String.Equals(lObj.TechName, iTechName, StringComparison.OrdinalIgnoreCase) Then Return lObj
            Next
            Return Nothing
        End Function

        ''' <summary>The role with that ID, case-insensitive; Nothing when the server has none.</summary>
        Public Function FindRole(ByVal iID As String) As StandInRole
            For Each lRole As StandInRole In Roles
                If String.Equals(lRole.ID, iID, StringComparison.OrdinalIgnoreCase) Then Return lRole
            Next
            Return Nothing
        End Function

        ''' <summary>Adds a reference to the object to the role, once.</summary>
        Public Sub AddToRole(ByVal iRole As StandInRole, ByVal iObj As StandInObject)
            If Not iRole.Entries.Contains(iObj) Then iRole.Entries.Add(iObj)
        End Sub

        ''' <summary>All objects of one type string, in seed order.</summary>
        Public Function ObjectsOfType(ByVal iObjType As String) As List(Of StandInObject)
            Return Objects.FindAll(Function(o) o.ObjType = iObjType)
        End Function

        ''' <summary>Takes the exclusive lock for the current user: 0, or 8 when anybody holds it already.</summary>
        Public Function Enqueue(ByVal iObjType As String, ByVal iObjID As String) As Integer
            If LockHolder(iObjType, iObjID) IsNot Nothing Then Return 8
            Locks(LockKey(iObjType, iObjID)) = User
            Return 0
        End Function

        ''' <summary>Frees the current user's lock: 0, or 8 when another user holds it.</summary>
        Public Function Dequeue(ByVal iObjType As String, ByVal iObjID As String) As Integer
            Dim lHolder As String = LockHolder(iObjType, iObjID)
            If lHolder IsNot Nothing AndAlso lHolder <> User Then Return 8
            Locks.Remove(LockKey(iObjType, iObjID))
            Return 0
        End Function

        ''' <summary>The user holding the lock on the object, Nothing when it is free.</summary>
        Public Function LockHolder(ByVal iObjType As String, ByVal iObjID As String) As String
            Dim lHolder As String = Nothing
            Locks.TryGetValue(LockKey(iObjType, iObjID), lHolder)
            Return lHolder
        End Function

        Private Shared Function LockKey(ByVal iObjType As String, ByVal iObjID As String) As String
            Return iObjType & "/" & iObjID.ToUpperInvariant()
        End Function

        ''' <summary>Writes what the server (or a program it stands in for) does to the log.</summary>
        Public Shared Sub Log(ByVal iText As String)
            com.sap.bi.et.common.appl.Log.Push("[server] " & iText)
        End Sub

    End Class

End Namespace
