Public Class frmMain

    ''' <summary>
    ''' The program being edited, one CodeLine a grid row.
    ''' </summary>
    Friend Lines As New CodeLineCollection

    ''' <summary>
    ''' A program whose addresses still change after this many passes is shown as it stands.
    ''' </summary>
    Private Const MAX_PASSES As Integer = 10

    Dim FileName As String = ""

    ' Set while the grid is filled from Lines, so that its events are not taken as edits.
    Dim Updating As Boolean

    ' Every change to a line's code keeps the row as it was; Undo takes back the newest.
    Dim UndoList As New List(Of clsUndo)

    Private Sub dgvCode_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCode.CellValueChanged
        ' Under Mono the new row at the bottom gets its text before it is a line's row: UserAddedRow
        ' takes the text then.
        If Updating Or e.RowIndex < 0 Or e.ColumnIndex <> colCode.Index OrElse dgvCode.Rows(e.RowIndex).IsNewRow Then Exit Sub
        TakeTypedCode(e.RowIndex)
    End Sub

    Private Sub dgvCode_UserAddedRow(sender As Object, e As DataGridViewRowEventArgs) Handles dgvCode.UserAddedRow
        ' e.Row is the grid's next new row; the row above it is the one typed into.
        Dim Row As Integer = e.Row.Index - 1
        If Row >= Lines.Count AndAlso dgvCode(colCode.Index, Row).Value & "" <> "" Then TakeTypedCode(Row)
    End Sub

    Private Sub TakeTypedCode(Row As Integer)
        SetLineCode(Row, dgvCode(colCode.Index, Row).Value & "")
        CompileProgram()
    End Sub

    Private Sub dgvCode_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvCode.RowsRemoved
        ' The grid also takes away and puts back its new row at the bottom, which has no line.
        If Updating Or e.RowIndex >= Lines.Count Then Exit Sub
        For Row As Integer = Math.Min(e.RowIndex + e.RowCount, Lines.Count) - 1 To e.RowIndex Step -1
            Lines.Remove(Row)
        Next
        CompileProgram()
    End Sub

    ''' <summary>
    ''' Keeps the row for an undo and sets the code of its line; the new row at the bottom gets a
    ''' line first.
    ''' </summary>
    Private Sub SetLineCode(Row As Integer, Code As String)
        Do While Lines.Count <= Row
            Lines.Add(New CodeLine)
        Loop
        Dim Line As CodeLine = Lines(Row)
        UndoList.Add(New clsUndo With {.Address = dgvCode(colAddress.Index, Row).Value & "", .Code = Line.CodeLine, .HexCode = Line.HexCode,
                                       .ErrorMessage = Line.CompileError, .LineNumber = Row, .TopLine = dgvCode.FirstDisplayedScrollingRowIndex})
        Line.CodeLine = Code
    End Sub

    Private Sub mnuEditUndo_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditUndo.Click
        If UndoList.Count = 0 Then Exit Sub
        Dim Undo As clsUndo = UndoList(UndoList.Count - 1)
        UndoList.RemoveAt(UndoList.Count - 1)
        ' A line deleted since has nothing to take back.
        If Undo.LineNumber < Lines.Count Then Lines(Undo.LineNumber).CodeLine = Undo.Code
        CompileProgram()
        If Undo.TopLine >= 0 And Undo.TopLine < dgvCode.Rows.Count Then dgvCode.FirstDisplayedScrollingRowIndex = Undo.TopLine
    End Sub

    Private Sub dgvCode_CurrentCellChanged(sender As Object, e As EventArgs) Handles dgvCode.CurrentCellChanged
        ShowHelp()
    End Sub

    ''' <summary>
    ''' Shows the selected line's instruction and its help in the status bar. As in CodeLine, a line
    ''' that does not start with a space starts with a label.
    ''' </summary>
    Private Sub ShowHelp()
        Dim Row As Integer = dgvCode.CurrentCellAddress.Y
        lblHelp.Text = ""
        If Row < 0 Or Row >= Lines.Count Then Exit Sub
        Dim Code As String = Lines(Row).CodeLine
        Dim Words() As String = Split(Code & ";", ";")(0).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Index As Integer = IIf(Code.StartsWith(" "), 0, 1)
        If Words.Length <= Index Then Exit Sub
        Dim OpCode As clsOpCode = Lines.OpCodes.Find(Function(Op) Op.Mnemonic = Words(Index).ToUpper)
        If OpCode IsNot Nothing Then lblHelp.Text = OpCode.Mnemonic & ": " & OpCode.Help
    End Sub

    ''' <summary>
    ''' A line's address follows from the line before it, and a label may be used above the line
    ''' that defines it, so the lines are compiled in order, pass after pass, until no line's
    ''' address, hex or label changes. Then every row shows what its line gives.
    ''' </summary>
    Private Sub CompileProgram()
        Dim Changed As Boolean = True
        For Pass As Integer = 1 To MAX_PASSES
            If Not Changed Then Exit For
            Changed = False
            For Row As Integer = 0 To Lines.Count - 1
                With Lines(Row)
                    Dim OldAddress As Integer = .LineAddress
                    Dim OldHex As String = .HexCode
                    Dim OldLable As String = .Lable
                    .CompileLine()
                    If .LineAddress <> OldAddress Or .HexCode <> OldHex Or .Lable <> OldLable Then Changed = True
                End With
            Next
        Next

        Updating = True
        ' The new row at the bottom, if the grid shows one now, has no line.
        Do While dgvCode.Rows.Count - IIf(dgvCode.NewRowIndex < 0, 0, 1) < Lines.Count
            dgvCode.Rows.Add()
        Loop
        Do While dgvCode.Rows.Count - IIf(dgvCode.NewRowIndex < 0, 0, 1) > Lines.Count
            dgvCode.Rows.RemoveAt(Lines.Count)
        Loop
        For Row As Integer = 0 To Lines.Count - 1
            With Lines(Row)
                dgvCode.Rows(Row).SetValues(IIf(.LineAddress = -1, "", Hex(.LineAddress).PadLeft(4, "0"c)), .CodeLine, .HexCode, .CompileError)
            End With
        Next
        Updating = False
        ShowHelp()
    End Sub

    Private Sub mnuFileNew_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileNew.Click
        Lines.Clear()
        UndoList.Clear()
        FileName = ""
        CompileProgram()
    End Sub

    Private Sub mnuFileOpen_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileOpen.Click
        Using dlgOpen As New OpenFileDialog
            If dlgOpen.ShowDialog() = DialogResult.OK Then OpenFile(dlgOpen.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Reads a text file, one source line a line, as the program.
    ''' </summary>
    Friend Sub OpenFile(Path As String)
        Lines.Clear()
        UndoList.Clear()
        For Each Text As String In IO.File.ReadAllLines(Path)
            Lines.Add(New CodeLine With {.CodeLine = Text})
        Next
        FileName = Path
        CompileProgram()
    End Sub

    Private Sub mnuFileSave_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileSave.Click
        If FileName = "" Then
            Using dlgSave As New SaveFileDialog
                If dlgSave.ShowDialog() <> DialogResult.OK Then Exit Sub
                FileName = dlgSave.FileName
            End Using
        End If
        SaveFile(FileName)
    End Sub

    ''' <summary>
    ''' Writes every line's CodeLine, one a line.
    ''' </summary>
    Friend Sub SaveFile(Path As String)
        Dim Text As New List(Of String)
        For Row As Integer = 0 To Lines.Count - 1
            Text.Add(Lines(Row).CodeLine)
        Next
        IO.File.WriteAllLines(Path, Text)
        FileName = Path
    End Sub

    Private Sub mnuFileLoadEquates_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileLoadEquates.Click
        Using dlgOpen As New OpenFileDialog
            If dlgOpen.ShowDialog() = DialogResult.OK Then LoadEquates(dlgOpen.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Reads a file of equate lines (NAME = value) into Lines.Equates, each replacing one of the
    ''' same name; other lines are passed over. Then the program is compiled again.
    ''' </summary>
    Friend Sub LoadEquates(Path As String)
        ' Each line is compiled apart from the program, so that neither its labels nor the equates
        ' already loaded count as taken names.
        Dim Scratch As New CodeLineCollection
        For Each Text As String In IO.File.ReadAllLines(Path)
            Dim Line As New CodeLine With {.CodeLine = Text, .Parent = Scratch}
            If Line.CompileLine() AndAlso Line.IsEquate Then
                Lines.Equates.RemoveAll(Function(Equate) Equate.Name = Line.Lable)
                Lines.Equates.Add(New clsEquate With {.Name = Line.Lable, .Address = Hex(Line.LineAddress), .Source = IO.Path.GetFileName(Path)})
                Lines.UpdateLinesThatReference(Line.Lable)
            End If
        Next
        CompileProgram()
    End Sub

    Private Sub mnuEditInsertLine_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditInsertLine.Click
        Dim Row As Integer = dgvCode.CurrentCellAddress.Y
        ' Before takes the Collection's 1-based position; with no line selected the line goes last.
        Lines.Add(New CodeLine, , IIf(Row >= 0 And Row < Lines.Count, Row + 1, Nothing))
        CompileProgram()
    End Sub

    Private Sub mnuEditFindReplace_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditFindReplace.Click
        frmFindReplace.Show()
    End Sub

    ''' <summary>
    ''' Selects the next row after the selected one, wrapping to the top, whose code holds Text, and
    ''' returns the 0-based column of the match, or -1 when no line holds it.
    ''' </summary>
    Friend Function FindTextInLine(Text As String, MatchCase As Boolean) As Integer
        Dim Row As Integer = dgvCode.CurrentCellAddress.Y
        For Count As Integer = 1 To Lines.Count
            Row = IIf(Row + 1 < Lines.Count, Row + 1, 0)
            Dim Column As Integer = InStr(Lines(Row).CodeLine, Text, IIf(MatchCase, CompareMethod.Binary, CompareMethod.Text)) - 1
            If Column > -1 Then
                dgvCode.CurrentCell = dgvCode(colCode.Index, Row)
                Return Column
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Replaces FindText, found at Column of the selected row's code, and compiles.
    ''' </summary>
    Friend Sub ReplaceTextInLine(FindText As String, ReplaceText As String, MatchCase As Boolean, Column As Integer)
        Dim Row As Integer = dgvCode.CurrentCellAddress.Y
        Dim Code As String = Lines(Row).CodeLine
        SetLineCode(Row, Code.Substring(0, Column) & ReplaceText & Code.Substring(Column + FindText.Length))
        CompileProgram()
    End Sub

    ''' <summary>
    ''' Replaces FindText in every line and returns how many lines changed. TextCompare is True for
    ''' a compare that ignores case (CompareMethod.Text), False for an exact one.
    ''' </summary>
    Friend Function ReplaceAll(FindText As String, ReplaceText As String, TextCompare As Boolean) As Integer
        Dim Changed As Integer = 0
        For Row As Integer = 0 To Lines.Count - 1
            Dim Code As String = Replace(Lines(Row).CodeLine, FindText, ReplaceText, , , IIf(TextCompare, CompareMethod.Text, CompareMethod.Binary))
            If Code <> Lines(Row).CodeLine Then
                SetLineCode(Row, Code)
                Changed += 1
            End If
        Next
        CompileProgram()
        Return Changed
    End Function

End Class
