Imports System.IO
Imports com.sap.bi.et.Communication

''' <summary>What the tests share: a freshly seeded server and the log (console) output.</summary>
Public Class TestSupport
    ''' <summary>Logs on to a freshly seeded stand-in server, as the library's caller does.</summary>
    Public Shared Sub LogOnFresh()
        StandInServer.Disconnect()
        Assert.True(com.sap.bi.et.wad.WADBackend.WADOSDialogues.InitRfcConnection(True))
    End Sub

    ''' <summary>Runs the action and returns what it wrote to the log.</summary>
    Public Shared Function LogOf(ByVal iAction As Action) As String
        Dim lOld As TextWriter = Console.Out
        Dim lLog As New StringWriter
        Console.SetOut(lLog)
        Try
            iAction()
        Finally
            Console.SetOut(lOld)
        End Try
        Return lLog.ToString()
    End Function

    ''' <summary>A template built from text, as a loaded one is.</summary>
    Public Shared Function Template(ByVal iTechName As String, ByVal iText As String) As com.sap.bi.et.wad.pageobjects.WebTemplate35
        Dim lTemplate = com.sap.bi.et.wad.pageobjects.WebTemplate35.CreateNewTemplate(False, iTechName, iTechName & " text")
        lTemplate.SetDocumentText(iText)
        Return lTemplate
    End Function
End Class
