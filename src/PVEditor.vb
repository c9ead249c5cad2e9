Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Opens frmPVEditor on the efficiency point list behind PVPanel.Profiles.
''' </summary>
Public Class PVEditor
    Inherits UITypeEditor
    'Needed to allow a modal dialog to appear when selected from ths grid.

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        ' Without this grid service no dialog is shown and the value comes back untouched.
        Dim edSvc As IWindowsFormsEditorService = _
            CType(provider.GetService(GetType(IWindowsFormsEditorService)), _
            IWindowsFormsEditorService)

        If edSvc IsNot Nothing Then

            'ShowDialog creates a modal dialog.
            Using frm As New frmPVEditor(value.profiles)
                edSvc.ShowDialog(frm)
            End Using

        End If

        ' The same object is returned, so edits reach the panel only through that shared list.
        Return value

    End Function

End Class
