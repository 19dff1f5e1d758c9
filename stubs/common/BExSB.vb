' Stand-in for the front-end framework's status bar (com.sap.bi.et.common.BExSB): lines on the console.
Namespace com.sap.bi.et.common.BExSB

    Public Class BExSBMsg
        Public Enum EnumBEXSBState
            eOK
            eError
            eBusy
        End Enum
    End Class

    Public Class BExSBMgr

        Public Shared Sub StartBusy(ByVal iPrefix As String)
            Console.Out.WriteLine("[busy] " & iPrefix & " start")
        End Sub

        Public Shared Sub StopBusy(ByVal iPrefix As String)
            Console.Out.WriteLine("[busy] " & iPrefix & " stop")
        End Sub

        Public Shared Sub SetStatusBar(ByVal iState As BExSBMsg.EnumBEXSBState, ByVal iText As String)
            Console.Out.WriteLine("[status " & iState.ToString() & "] " & iText)
        End Sub

        Public Shared Sub SetStatusBarWAD(ByVal iState As BExSBMsg.EnumBEXSBState, ByVal iText As String)
            SetStatusBar(iState, iText)
        End Sub

    End Class

End Namespace
