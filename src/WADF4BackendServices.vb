' Supplies the F4-help provider with a routine that turns a data provider's XML element into
' request parameters. The shared constructor calls init, which installs AddDPToItParams as the
' AddDPToItParams delegate on WADServices.WADF4HelpProvider. Callers then invoke it through that
' delegate, passing a parameter table and a key string that both grow with each call.
Option Strict On
Imports com.sap.bi.et.Communication.RRXWS
''' <summary>
''' holds the backend services for F4-Help
''' </summary>
''' <remarks></remarks>
Public Class WADF4BackendServices
    Private Shared smInitialized As Boolean

    ''' <summary>
    ''' Reads the data provider's initial state type and appends one parameter row naming its
    ''' technical name, plus a matching segment to cKey. For example, a query named ZQ1 adds the row
    ''' QUERY=ZQ1 and turns a key "X" into "X;QU=ZQ1". An info cube adds INFOCUBE with ";IC=", and a
    ''' query view adds QUERYVIEWID with ";QV=". Nothing is added when iDPNode is Nothing or the
    ''' technical name is empty, and any other state type only raises a trace failure.
    ''' </summary>
    Private Shared Sub AddDPToItParams(ByVal iDPNode As Xml.XmlElement, ByVal cTParams As RRXWS.RSWEBPUB_T_PARAMETER, ByRef cKey As String)
        If Not iDPNode Is Nothing Then
            Dim lWADDP As New pageobjects.WebDataProvider(iDPNode)
            Dim lParameter As RRXWS.RSWEBPUB_S_PARAMETER
            Select Case lWADDP.InitialStateType
                Case wadconst.IWebDataProvider.EnumDataDPInitialStateType.query
                    If lWADDP.TechnicalName <> String.Empty Then
                        lParameter = CType(cTParams.CreateNewRow, RRXWS.RSWEBPUB_S_PARAMETER)
                        lParameter.PARAMETER = "QUERY"
                        lParameter.VALUE = lWADDP.TechnicalName
                        cKey = cKey & ";QU=" & lParameter.VALUE
                        cTParams.Add(lParameter)
                    End If
                Case wadconst.IWebDataProvider.EnumDataDPInitialStateType.infocube
                    If lWADDP.TechnicalName <> String.Empty Then
                        lParameter = CType(cTParams.CreateNewRow, RRXWS.RSWEBPUB_S_PARAMETER)
                        lParameter.PARAMETER = "INFOCUBE"
                        lParameter.VALUE = lWADDP.TechnicalName
                        cTParams.Add(lParameter)
                        cKey = cKey & ";IC=" & lParameter.VALUE
                    End If
                Case wadconst.IWebDataProvider.EnumDataDPInitialStateType.queryview
                    If lWADDP.TechnicalName <> String.Empty Then
                        lParameter = CType(cTParams.CreateNewRow, RRXWS.RSWEBPUB_S_PARAMETER)
                        lParameter.PARAMETER = "QUERYVIEWID"
                        lParameter.VALUE = lWADDP.TechnicalName
                        cKey = cKey & ";QV=" & lParameter.VALUE
                        cTParams.Add(lParameter)
                    End If
                Case Else
                    appl.Log.Trace.Fail("This Dataprovider type not supported", "")
            End Select
        End If
    End Sub

    Shared Sub New()
        WADF4BackendServices.init()
    End Sub

    Public Shared Sub init()
        ' The flag makes repeated init calls, including the one from the shared constructor,
        ' install the delegate just once.
        If Not smInitialized Then
            smInitialized = True
            Dim ldel As New WADServices.WADF4HelpProvider.DelegAddDPToItParams(AddressOf WADF4BackendServices.AddDPToItParams)
            WADServices.WADF4HelpProvider.AddDPToItParams = ldel
        End If
    End Sub

End Class
