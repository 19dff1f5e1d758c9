Imports System.Xml
Imports com.sap.bi.et.common
Imports com.sap.bi.et.Communication

Namespace Global.com.sap.bi.et.wad.WADServices

    ''' <summary>Shows the outcome of a server call to the user.</summary>
    Public Class WADRFCMessageDisplay

        ''' <summary>
        ''' Shows the messages of the table and, for a nonzero return code, the code with the
        ''' function module's name; nothing when there is neither.
        ''' </summary>
        Public Shared Sub processRFCResult(ByVal iMessages As RSWAD.BICS_PROV_T_MESSAGE, ByVal iRc As Integer, _
                                           ByVal iMessage As String, ByVal iFunctionModule As String)
            Dim lText As String = iMessage
            For Each lRow As RSWAD.BICS_PROV_S_MESSAGE In iMessages
                lText = lText & vbNewLine & lRow.MESSAGE
            Next
            If iRc <> 0 Then
                lText = wadconst.WADR3Text.R3Text("ID_WP_RFC_FAILED", "Call of '&1' failed with return code &2.", iFunctionModule, CStr(iRc)) & vbNewLine & lText
            End If
            If lText.Trim() <> "" Then
                Message.MsgBox(lText.Trim(), MsgBoxStyle.Exclamation, wadconst.GlobalConst.AppTitle)
            End If
        End Sub

        ''' <summary>
        ''' Logs the exception of a server call and turns it into a nonzero return code, which is
        ''' set in cRc and returned.
        ''' </summary>
        Public Shared Function ProcessRFCException(ByVal iException As Exception, ByRef cRc As Integer, _
                                                   ByVal iFunctionModule As String) As Integer
            appl.Log.Trace.Exception(iException, "Call of '" & iFunctionModule & "' failed.")
            If cRc = 0 Then cRc = 8
            Return cRc
        End Function

    End Class

    ''' <summary>
    ''' Hands the F4 help the back-end service that adds a data provider's initial state to the F4
    ''' parameters; WADF4BackendServices.init registers it.
    ''' </summary>
    Public Class WADF4HelpProvider
        Public Delegate Sub DelegAddDPToItParams(ByVal iDPNode As XmlElement, ByVal cTParams As RRXWS.RSWEBPUB_T_PARAMETER, ByRef cKey As String)

        Public Shared AddDPToItParams As DelegAddDPToItParams
    End Class

End Namespace
