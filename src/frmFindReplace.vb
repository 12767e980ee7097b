Public Class frmFindReplace

    Dim LastFindRow As Integer

    Private Sub frmFindReplace_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' lblFind and cboFind sit on tabReplace. Moving them onto the form shows them on both
        ' tabs. The offsets turn tab-page coordinates into form coordinates, so they are applied
        ' before Parent changes.
        With lblFind
            'Relocate the Find label to work over the form, not the tab page
            .Left += tbsFindReplace.Left + tabFind.Left
            .Top += tbsFindReplace.Top + tabFind.Top
            .Parent = Me
            ' Keeps the tab control from drawing over it.
            .BringToFront()
            .BackColor = tabReplace.BackColor
        End With

        With cboFind
            'Relocate the Find combobox to work over the form, not the tab page
            .Left += tbsFindReplace.Left + tabFind.Left
            .Top += tbsFindReplace.Top + tabFind.Top
            .Parent = Me
            .BringToFront()
        End With

        'Make sure the form is on top of other forms
        Me.TopMost = True
        lblStatus.Text = ""

    End Sub

    Private Sub tbsFindReplace_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles tbsFindReplace.SelectedIndexChanged
        ' Relies on the tab caption, so renaming "Find" changes which tab shows the replace
        ' buttons.
        Dim bVisible As Boolean = (tbsFindReplace.SelectedTab.Text <> "Find")
        btnReplace.Visible = bVisible
        btnReplaceAll.Visible = bVisible
        lblStatus.Text = ""

    End Sub

    Private Sub btnFindNext_Click(sender As System.Object, e As System.EventArgs) Handles btnFindNext.Click
        ' Empty search text does nothing and never enters the history.
        If cboFind.Text <> "" Then
            frmMain.FindTextInLine(cboFind.Text, chkMatchCase.Checked)
            'Add this to the find list if it is not there already
            If cboFind.Items.Contains(cboFind.Text) = False Then cboFind.Items.Add(cboFind.Text)
        End If

    End Sub

    Private Sub btnReplaceAll_Click(sender As System.Object, e As System.EventArgs) Handles btnReplaceAll.Click
        Dim iReplaceCount As Integer = frmMain.ReplaceAll(cboFind.Text, cboReplace.Text, CBool(IIf(chkMatchCase.Checked, CompareMethod.Binary, CompareMethod.Text)))
        lblStatus.Text = "Data replaced in " & iReplaceCount & " code lines"

    End Sub

    Private Sub btnReplace_Click(sender As System.Object, e As System.EventArgs) Handles btnReplace.Click
        Dim iFoundColumn As Integer
        iFoundColumn = frmMain.FindTextInLine(cboFind.Text, chkMatchCase.Checked)
        ' A column of -1 means no match, so nothing is replaced.
        If iFoundColumn > -1 Then frmMain.ReplaceTextInLine(cboFind.Text, cboReplace.Text, chkMatchCase.Checked, iFoundColumn)

    End Sub

End Class
