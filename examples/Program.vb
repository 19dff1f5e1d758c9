Imports System.IO
Imports com.sap.bi.et.wad.WADBackend

''' <summary>
''' Uses the library the way its caller does: logs on, uploads the sample template, asks whether it
''' is locked and lists the template open history.
''' </summary>
Module Program
    Sub Main()
        If Not WADOSDialogues.InitRfcConnection(True) Then
            Console.WriteLine("Log-on failed.")
            Return
        End If
        Dim lFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-template.htm")
        Dim lContext As New WADObjectSaveContext("ZT_EXAMPLE", "Example sales overview", "", "", True)
        Console.WriteLine("Uploaded ZT_EXAMPLE: " & WADBackendTemplate35Services.UploadTemplate35(lFile, lContext))
        Console.WriteLine("ZT_EXAMPLE locked: " & WADBackendTemplate35Services.TemplateIsLocked("ZT_EXAMPLE", "E"))
        Console.WriteLine("ZT_LOCKED locked: " & WADBackendTemplate35Services.TemplateIsLocked("ZT_LOCKED", "E"))
        For Each lRow As com.sap.bi.et.common.BExOH.BExOHdtsOpenHistory.dtaBExOHRow In WADOSDialogues.GetHistoryTemplateList().Rows
            Console.WriteLine("History: " & lRow.TECHNAME & " - " & lRow.DESCRIPTION)
        Next
    End Sub
End Module
