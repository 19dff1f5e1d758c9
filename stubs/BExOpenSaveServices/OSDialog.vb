' Stand-in for the open/save service's dialogs (com.sap.bi.et.BExOpenSaveServices): one small modal form, rows of captioned controls, OK and Cancel.
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms

Namespace com.sap.bi.et.BExOpenSaveServices

    Friend Class OSDialog
        Inherits Form

        Private mTop As Integer = 12

        Public Sub New(ByVal iName As String, ByVal iTitle As String, ByVal iDefaultTitle As String)
            Name = iName
            Text = If(String.IsNullOrEmpty(iTitle), iDefaultTitle, iTitle)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
        End Sub

        ''' <summary>Puts a caption and below it the control, full width, as the next row.</summary>
        Public Sub AddRow(ByVal iCaption As String, ByVal iControl As Control, ByVal iHeight As Integer)
            Dim lLabel As New Label
            lLabel.Text = iCaption
            lLabel.SetBounds(12, mTop, 400, 16)
            mTop += 18
            iControl.SetBounds(12, mTop, 400, iHeight)
            mTop += iHeight + 10
            Controls.Add(lLabel)
            Controls.Add(iControl)
        End Sub

        ''' <summary>Adds OK and Cancel, shows the form modally; True when it was closed with OK.</summary>
        Public Function Ask(ByVal iParent As Form) As Boolean
            Dim lOK As New Button
            lOK.Name = "btnOK"
            lOK.Text = "OK"
            lOK.DialogResult = DialogResult.OK
            lOK.SetBounds(256, mTop, 75, 25)
            Dim lCancel As New Button
            lCancel.Name = "btnCancel"
            lCancel.Text = "Cancel"
            lCancel.DialogResult = DialogResult.Cancel
            lCancel.SetBounds(337, mTop, 75, 25)
            Controls.Add(lOK)
            Controls.Add(lCancel)
            AcceptButton = lOK
            CancelButton = lCancel
            ClientSize = New Size(424, mTop + 37)
            Return ShowDialog(iParent) = DialogResult.OK
        End Function

    End Class

End Namespace
