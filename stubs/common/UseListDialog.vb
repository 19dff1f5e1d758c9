' Stand-in for the front-end framework's where-used dialog (com.sap.bi.et.common.CACommonGuiServices).
Imports System.Data
Imports System.Windows.Forms

Namespace com.sap.bi.et.common.CACommonGuiServices

    ''' <summary>A modal dialog showing an object and the rows of its use list.</summary>
    Public Class UseListDialog
        Inherits Form

        Private lblObject As New Label()
        Private lstUseList As New ListBox()
        Private btnOK As New Button()
        Private mObjType, mObjText, mObjName As String

        Public Property UseList() As Object

        Public Sub New()
            Text = "Where-Used List"
            ClientSize = New Drawing.Size(420, 260)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            MaximizeBox = False
            lblObject.SetBounds(10, 10, 400, 20)
            lstUseList.Name = "lstUseList"
            lstUseList.SetBounds(10, 35, 400, 180)
            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.SetBounds(335, 225, 75, 25)
            Controls.AddRange(New Control() {lblObject, lstUseList, btnOK})
            AcceptButton = btnOK
            CancelButton = btnOK
        End Sub

        Public Sub SetObjectInfo(ByVal iObjType As String, ByVal iObjText As String, ByVal iObjName As String)
            mObjType = iObjType
            mObjText = iObjText
            mObjName = iObjName
        End Sub

        Public Sub Run()
            lblObject.Text = mObjType & " " & mObjName & " (" & mObjText & ")"
            lstUseList.Items.Clear()
            Dim lList As Object = UseList
            If TypeOf lList Is DataTable Then lList = CType(lList, DataTable).Rows
            If TypeOf lList Is IEnumerable AndAlso Not TypeOf lList Is String Then
                For Each lEntry As Object In CType(lList, IEnumerable)
                    If TypeOf lEntry Is DataRow Then
                        lstUseList.Items.Add(String.Join(" | ", CType(lEntry, DataRow).ItemArray))
                    Else
                        lstUseList.Items.Add(lEntry.ToString())
                    End If
                Next
            ElseIf lList IsNot Nothing Then
                lstUseList.Items.Add(lList.ToString())
            End If
            ShowDialog()
        End Sub

    End Class

End Namespace
