' Stand-in for the communication layer's entry points: log-on, connection, the RFC proxies (RZX2, RSAH, RZX0)
' and the browser launch. Every proxy call works on the in-process stand-in server (StandInServer.vb).
Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.Communication.RZX2
Imports com.sap.bi.et.Communication.RZX0

Namespace com.sap.bi.et.Communication

    Public Class CommunicationFactory

        Private Shared ReadOnly sConnection As New BExSAPConnection
        Private Shared ReadOnly sRZX2 As New RZX2Proxy
        Private Shared ReadOnly sRSAH As New RSAHProxy
        Private Shared ReadOnly sRZX0 As New RZX0Proxy

        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return StandInServer.IsConnected
            End Get
        End Property

        ''' <summary>Sign-in stand-in: no dialog; connects to the seeded system (kept when already connected).
        ''' The sign-in options of the callers are taken as Object, as they pass Nothing or True, True or 1.</summary>
        Public Shared Function LogOn(ByVal iOption1 As Object, ByVal iOption2 As Object, ByVal iOption3 As Boolean, ByVal iOption4 As Boolean) As BExSAPConnection
            If Not StandInServer.IsConnected Then
                Dim lServer As StandInServer = StandInServer.Connect()
                StandInServer.Log("logged on to system " & lServer.SystemName & " as " & lServer.User)
            End If
            Return sConnection
        End Function

        Public Shared ReadOnly Property SAPConnection() As BExSAPConnection
            Get
                Return sConnection
            End Get
        End Property

        Public Shared ReadOnly Property RZX2() As RZX2Proxy
            Get
                Return sRZX2
            End Get
        End Property

        Public Shared ReadOnly Property RSAH() As RSAHProxy
            Get
                Return sRSAH
            End Get
        End Property

        Public Shared ReadOnly Property RZX0() As RZX0Proxy
            Get
                Return sRZX0
            End Get
        End Property

    End Class

    ''' <summary>The connection; its values come from the connected server (reading them before log-on throws).</summary>
    Public Class BExSAPConnection

        Public ReadOnly Property ServerVersion() As String
            Get
                Return StandInServer.Current.ServerVersion
            End Get
        End Property

        Public ReadOnly Property BWLogSystemName() As String
            Get
                Return StandInServer.Current.LogSystemName
            End Get
        End Property

    End Class

    ''' <summary>The template RFCs, on the server state.</summary>
    Public Class RZX2Proxy

        Public Sub RZX2_TEMPLATE_GET_CreateTables(ByRef cParams As RSZW_IPAR_TMPLGETTable, ByRef cTemplate As RSZW_TEMPLATETable, _
                                                  ByRef cBlobData As RSZW_BLOBDATATable, ByRef cBlobInfo As RSZW_BLOBINFOTable, _
                                                  ByRef cItem As RSZW_ITEMTable, ByRef cItemAttr As RSZW_ITEMATTRTable, _
                                                  ByRef cItemBlobData As RSZW_BLOBDATATable, ByRef cItemBlobInfo As RSZW_BLOBINFOTable, _
                                                  ByRef cMessage As RSZW_EPAR_TMPLGETTable)
            cParams = New RSZW_IPAR_TMPLGETTable
            cTemplate = New RSZW_TEMPLATETable
            cBlobData = New RSZW_BLOBDATATable
            cBlobInfo = New RSZW_BLOBINFOTable
            cItem = New RSZW_ITEMTable
            cItemAttr = New RSZW_ITEMATTRTable
            cItemBlobData = New RSZW_BLOBDATATable
            cItemBlobInfo = New RSZW_BLOBINFOTable
            cMessage = New RSZW_EPAR_TMPLGETTable
        End Sub

        ''' <summary>The template named in the first parameter row: its row and text; takes the lock for a
        ''' non-blank ENQUEUE_MODE unless AS_COPY, rc 8 when the lock is held. Unknown name: no row, rc 0.</summary>
        Public Sub RZX2_TEMPLATE_GET(ByRef eRC As Integer, ByRef eResultString As String, ByVal iParams As RSZW_IPAR_TMPLGETTable, _
                                     ByVal cTemplate As RSZW_TEMPLATETable, ByVal cBlobData As RSZW_BLOBDATATable, _
                                     ByVal cBlobInfo As RSZW_BLOBINFOTable, ByVal cItem As RSZW_ITEMTable, _
                                     ByVal cItemAttr As RSZW_ITEMATTRTable, ByVal cItemBlobData As RSZW_BLOBDATATable, _
                                     ByVal cItemBlobInfo As RSZW_BLOBINFOTable, ByVal cMessage As RSZW_EPAR_TMPLGETTable)
            Dim lServer As StandInServer = StandInServer.Current
            Dim lParam As RSZW_IPAR_TMPLGET = iParams(0)
            eRC = 0
            Dim lObj As StandInObject = lServer.Find("HT", lParam.TMPLID)
            If lObj Is Nothing Then Return
            If Trim(lParam.ENQUEUE_MODE) <> "" AndAlso lParam.AS_COPY <> "X" Then
                eRC = lServer.Enqueue("HT", lObj.TechName)
                If eRC <> 0 Then
                    StandInServer.Log("template " & lObj.TechName & " is locked")
                    Return
                End If
            End If
            cTemplate.Add(TemplateRow(lObj))
            eResultString = lObj.Html
        End Sub

        Public Sub RZX2_TEMPLATE_SET_CreateTables(ByRef cParams As RSZW_IPAR_TMPLSETTable, ByRef cBlobData As RSZW_BLOBDATATable, _
                                                  ByRef cBlobInfo As RSZW_BLOBINFOTable, ByRef cTemplate As RSZW_TEMPLATETable, _
                                                  ByRef cMessage As RSZW_EPAR_TMPLSETTable)
            cParams = New RSZW_IPAR_TMPLSETTable
            cBlobData = New RSZW_BLOBDATATable
            cBlobInfo = New RSZW_BLOBINFOTable
            cTemplate = New RSZW_TEMPLATETable
            cMessage = New RSZW_EPAR_TMPLSETTable
        End Sub

        ''' <summary>Stores the template of the first parameter row with the text and flag of the first template
        ''' row and the html text, and adds it to the role named in ROLE when the server holds that role.
        ''' rc 8 for IS_NEW "X" on an existing name or a lock held by another user.</summary>
        Public Sub RZX2_TEMPLATE_SET(ByRef cHtmlText As String, ByRef eRC As Integer, ByVal iParams As RSZW_IPAR_TMPLSETTable, _
                                     ByVal iBlobData As RSZW_BLOBDATATable, ByVal iBlobInfo As RSZW_BLOBINFOTable, _
                                     ByVal iTemplate As RSZW_TEMPLATETable, ByVal cMessage As RSZW_EPAR_TMPLSETTable)
            Dim lServer As StandInServer = StandInServer.Current
            Dim lParam As RSZW_IPAR_TMPLSET = iParams(0)
            Dim lObj As StandInObject = lServer.Find("HT", lParam.TMPLID)
            If lObj IsNot Nothing AndAlso lParam.IS_NEW = "X" Then
                StandInServer.Log("template " & lObj.TechName & " exists already")
                eRC = 8
                Return
            End If
            Dim lHolder As String = lServer.LockHolder("HT", lParam.TMPLID)
            If lHolder IsNot Nothing AndAlso lHolder <> lServer.User Then
                StandInServer.Log("template " & lParam.TMPLID & " is locked by " & lHolder)
                eRC = 8
                Return
            End If
            If lObj Is Nothing Then
                lObj = New StandInObject
                lObj.ObjType = "HT"
                lObj.TechName = lParam.TMPLID
                lServer.Objects.Add(lObj)
            End If
            If iTemplate.Count > 0 Then
                lObj.Text = iTemplate(0).TEXT
                lObj.ItemLib = iTemplate(0).ITEMLIB = "X"
            End If
            lObj.Html = cHtmlText
            Dim lRole As StandInRole = lServer.FindRole(Trim(lParam.ROLE))
            If lRole IsNot Nothing Then lServer.AddToRole(lRole, lObj)
            StandInServer.Log("template " & lObj.TechName & " stored")
            eRC = 0
        End Sub

        Public Sub RZX2_TEMPLATE_INFO_GET_CreateTables(ByRef cParams As RSZW_IPAR_TMPLINFOGETTable, ByRef cItem As RSZW_ITEMTable, _
                                                       ByRef cQueryView As RSZW_QUERYVIEWTable, ByRef cBlobData As RSZW_BLOBDATATable, _
                                                       ByRef cBlobInfo As RSZW_BLOBINFOTable, ByRef cItemAttr As RSZW_ITEMATTRTable, _
                                                       ByRef cItemBlobData As RSZW_BLOBDATATable, ByRef cItemBlobInfo As RSZW_BLOBINFOTable, _
                                                       ByRef cMessage As RSZW_EPAR_TMPLINFOGETTable, ByRef cTemplate As RSZW_TEMPLATETable)
            cParams = New RSZW_IPAR_TMPLINFOGETTable
            cItem = New RSZW_ITEMTable
            cQueryView = New RSZW_QUERYVIEWTable
            cBlobData = New RSZW_BLOBDATATable
            cBlobInfo = New RSZW_BLOBINFOTable
            cItemAttr = New RSZW_ITEMATTRTable
            cItemBlobData = New RSZW_BLOBDATATable
            cItemBlobInfo = New RSZW_BLOBINFOTable
            cMessage = New RSZW_EPAR_TMPLINFOGETTable
            cTemplate = New RSZW_TEMPLATETable
        End Sub

        ''' <summary>Keeps the items and query views the server holds (an item gets its CLASS attribute row);
        ''' adds the template row for READ_TMPLDATA "X" when the template exists. rc 0.</summary>
        Public Sub RZX2_TEMPLATE_INFO_GET(ByRef eRC As Integer, ByVal iParams As RSZW_IPAR_TMPLINFOGETTable, ByVal cItem As RSZW_ITEMTable, _
                                          ByVal cQueryView As RSZW_QUERYVIEWTable, ByVal cBlobData As RSZW_BLOBDATATable, _
                                          ByVal cBlobInfo As RSZW_BLOBINFOTable, ByVal cItemAttr As RSZW_ITEMATTRTable, _
                                          ByVal cItemBlobData As RSZW_BLOBDATATable, ByVal cItemBlobInfo As RSZW_BLOBINFOTable, _
                                          ByVal cMessage As RSZW_EPAR_TMPLINFOGETTable, ByVal cTemplate As RSZW_TEMPLATETable)
            Dim lServer As StandInServer = StandInServer.Current
            Dim lParam As RSZW_IPAR_TMPLINFOGET = iParams(0)
            cItem.RemoveAll(Function(r) lServer.Find("WI", r.ITEMID) Is Nothing)
            For Each lItem As RSZW_ITEM In cItem
                Dim lAttr As New RSZW_ITEMATTR
                lAttr.ITEMID = lItem.ITEMID
                lAttr.ATTRNAME = "CLASS"
                lAttr.VALUE = lServer.Find("WI", lItem.ITEMID).Attribute
                cItemAttr.Add(lAttr)
            Next
            cQueryView.RemoveAll(Function(r) lServer.Find("QV", r.QUERYVIEWID) Is Nothing _
                                     AndAlso lServer.Find("QU", r.QUERYVIEWID) Is Nothing _
                                     AndAlso lServer.Find("IC", r.INFOCUBE) Is Nothing)
            If lParam.READ_TMPLDATA = "X" Then
                Dim lObj As StandInObject = lServer.Find("HT", lParam.TMPLID)
                If lObj IsNot Nothing Then cTemplate.Add(TemplateRow(lObj))
            End If
            eRC = 0
        End Sub

        Public Sub RZX2_OBJECT_ENQUEUE_CreateTables(ByRef cParams As RSZW_IPAR_OBJENQUEUETable)
            cParams = New RSZW_IPAR_OBJENQUEUETable
        End Sub

        ''' <summary>Takes the lock of each row; rc the first nonzero code.</summary>
        Public Sub RZX2_OBJECT_ENQUEUE(ByRef eRC As Integer, ByVal iParams As RSZW_IPAR_OBJENQUEUETable)
            Dim lServer As StandInServer = StandInServer.Current
            eRC = 0
            For Each lRow As RSZW_IPAR_OBJENQUEUE In iParams
                Dim lRC As Integer = lServer.Enqueue(lRow.OBJTYPE, lRow.OBJID)
                If eRC = 0 Then eRC = lRC
            Next
        End Sub

        Public Sub RZX2_OBJECT_DEQUEUE_CreateTables(ByRef cParams As RSZW_IPAR_OBJDEQUEUETable)
            cParams = New RSZW_IPAR_OBJDEQUEUETable
        End Sub

        ''' <summary>Frees the lock of each row; rc the first nonzero code.</summary>
        Public Sub RZX2_OBJECT_DEQUEUE(ByRef eRC As Integer, ByVal iParams As RSZW_IPAR_OBJDEQUEUETable)
            Dim lServer As StandInServer = StandInServer.Current
            eRC = 0
            For Each lRow As RSZW_IPAR_OBJDEQUEUE In iParams
                Dim lRC As Integer = lServer.Dequeue(lRow.OBJTYPE, lRow.OBJID)
                If eRC = 0 Then eRC = lRC
            Next
        End Sub

        Private Shared Function TemplateRow(ByVal iObj As StandInObject) As RSZW_TEMPLATE
            Dim lRow As New RSZW_TEMPLATE
            lRow.TMPLID = iObj.TechName
            lRow.TEXT = iObj.Text
            lRow.ITEMLIB = If(iObj.ItemLib, "X", "")
            lRow.TYPE = "00"
            Return lRow
        End Function

    End Class

    ''' <summary>Stands in for bringing the front-end GUI forward or hiding it.</summary>
    Public Class RSAHProxy

        Public Sub RSAH_ENSURE_GUI_VISIBLE(ByVal iFlag As String)
            Dim lServer As StandInServer = StandInServer.Current
            StandInServer.Log(If(iFlag = "X", "GUI visible", "GUI hidden"))
        End Sub

    End Class

    ''' <summary>Stands in for the documentation viewer.</summary>
    Public Class RZX0Proxy

        ''' <summary>Per row: TLOGO "!HLP" shows the help page OBJECT_NAME; otherwise the documentation of the
        ''' server object named OBJECT_NAME; eError 4 when there is none.</summary>
        Public Sub rszxBDNLaunch(ByVal iImport As RSZX_IPAR_BDN_LAUNCHTable, ByRef eExport As RSZX_EPAR_BDN_LAUNCHTable, ByRef eError As Integer)
            Dim lServer As StandInServer = StandInServer.Current
            eExport = New RSZX_EPAR_BDN_LAUNCHTable
            eError = 0
            For Each lRow As RSZX_IPAR_BDN_LAUNCH In iImport
                If lRow.TLOGO = "!HLP" Then
                    StandInServer.Log("documentation viewer: would show help page " & lRow.OBJECT_NAME)
                Else
                    Dim lObj As StandInObject = lServer.Objects.Find(Function(o) String.Equals(o.TechName, lRow.OBJECT_NAME, StringComparison.OrdinalIgnoreCase))
                    If lObj Is Nothing Then
                        StandInServer.Log("documentation viewer: no object " & lRow.OBJECT_NAME & " (" & lRow.TLOGO & ")")
                        eError = 4
                    Else
                        StandInServer.Log("documentation viewer: would show the documentation of " & lObj.ObjType & " " & lObj.TechName & _
                                          If(lRow.READ_ONLY = "X", " read-only", " for editing"))
                    End If
                End If
            Next
        End Sub

    End Class

    ''' <summary>Stands in for opening an object in the web browser.</summary>
    Public Class BExURLServices

        ''' <summary>Logs the URL it would open for the server object; throws for an unknown object.
        ''' The other arguments are the browser options of the callers; the stand-in ignores them.</summary>
        Public Shared Sub LaunchObjectInBrowser(ByVal iObjType As BExObjectType, ByVal iTechName As String, ByVal iOption1 As String, _
                                                ByVal iOption2 As Integer, ByVal iOption3 As String, ByVal iOption4 As Object)
            Dim lServer As StandInServer = StandInServer.Current
            Dim lType As String = BExObjectConversions.ObjType2ObjTypeString(iObjType)
            Dim lObj As StandInObject = lServer.Find(lType, iTechName)
            If lObj Is Nothing Then Throw New Exception("Object " & lType & " " & iTechName & " does not exist on system " & lServer.SystemName & ".")
            Dim lParam As String = If(iObjType = BExObjectType.view, "QUERYVIEWID", "QUERY")
            StandInServer.Log("browser: would open http://" & lServer.SystemName.ToLowerInvariant() & ".invalid/bw/web?CMD=LDOC&" & lParam & "=" & lObj.TechName)
        End Sub

    End Class

End Namespace
