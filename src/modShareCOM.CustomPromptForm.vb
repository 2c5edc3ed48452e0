Option Strict Off
Option Explicit On

Partial Module modShareCOM
    ''' <summary>
    ''' Puts the store's custom prompts into the captions of a form and its controls
    ''' (sCOMcustomPromptGSub); with bAutoSizeLabels the labels take the size of their new text.
    ''' </summary>
    Public Sub COMcustomPromptForm(ByRef frm As Object, Optional ByVal bAutoSizeLabels As Boolean = True)
        Try
            frm.Text = sCOMcustomPromptGSub(frm.Text, False)
            p_CustomPromptControls(CType(frm, Control).Controls, bAutoSizeLabels)
        Catch ex As Exception
            frmError.Warning("modShareCOM.COMcustomPromptForm", Err.Number, "Oops!")
        End Try
    End Sub

    Private Sub p_CustomPromptControls(ByVal oControls As Control.ControlCollection, ByVal bAutoSizeLabels As Boolean)
        For Each ctl As Control In oControls
            If TypeOf ctl Is Label OrElse TypeOf ctl Is ButtonBase OrElse TypeOf ctl Is GroupBox Then
                ctl.Text = sCOMcustomPromptGSub(ctl.Text, False)
                If bAutoSizeLabels AndAlso TypeOf ctl Is Label Then CType(ctl, Label).AutoSize = True
            End If
            p_CustomPromptControls(ctl.Controls, bAutoSizeLabels)
        Next
    End Sub
End Module
