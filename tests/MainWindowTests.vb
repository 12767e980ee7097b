<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the default instance frmMain, the one that frmFindReplace reaches, as a user does.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    ''' <summary>
    ''' Dispose clears this default instance, so the next test's first access builds a fresh frmMain
    ''' with no lines, undo entries or find list.
    ''' </summary>
    Private ReadOnly Main As frmMain = Global.AtariAssembler.My.MyProject.Forms.frmMain

    Public Sub New()
        Main.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The tests share these default instances, which is why the assembly turns off parallel
        ' test runs.
        Global.AtariAssembler.My.MyProject.Forms.frmFindReplace = Nothing
        Global.AtariAssembler.My.MyProject.Forms.frmMain = Nothing
    End Sub

    Private Function TempFile(ParamArray Source() As String) As String
        ' The function name is the return variable: GetTempFileName creates an empty file, which
        ' Source then overwrites; with no arguments the file stays empty.
        TempFile = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(TempFile, Source)
    End Function

    Private Sub Load(ParamArray Source() As String)
        ' Going through OpenFile clears UndoList and compiles the whole program before any
        ' assertion.
        Main.OpenFile(TempFile(Source))
    End Sub

    ''' <summary>
    ''' Address, Code, Hex and Error of every row, "|" between them.
    ''' </summary>
    Private Function Rows() As String()
        Dim Shown As New List(Of String)
        ' Only rows that have a line are read, so the grid's new row at the bottom is skipped;
        ' RTrim drops trailing spaces in the code column.
        For Row As Integer = 0 To Main.Lines.Count - 1
            Shown.Add(Main.dgvCode(0, Row).Value & "|" & RTrim(Main.dgvCode(1, Row).Value) & "|" & Main.dgvCode(2, Row).Value & "|" & Main.dgvCode(3, Row).Value)
        Next
        Return Shown.ToArray
    End Function

    Private Function Hex(Row As Integer) As String
        Return Main.dgvCode(2, Row).Value
    End Function

    Private Sub Type(Row As Integer, Code As String)
        ' Setting the cell's Value raises CellValueChanged, so each Type call records an undo
        ' entry and recompiles, as typing does.
        Main.dgvCode(1, Row).Value = Code
    End Sub

    <Fact>
    Public Sub TheProgramStartsAndKeepsItsMainWindowOpen()
        Using Program As Diagnostics.Process = Diagnostics.Process.Start("mono", """" & GetType(frmMain).Assembly.Location & """")
            ' Passes if the built program is still running under mono after five seconds; the
            ' process is then killed.
            Assert.False(Program.WaitForExit(5000))
            Program.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub LoadedProgramShowsAddressesAndBytes()
        Load("      *= $0600", "START LDX #$03", "LOOP  LDA TABLE,X", "      DEX", "      BNE LOOP",
             "      JMP DONE", "TABLE .BYTE ""AB"",1", "DONE  RTS")
        ' Compiling reformats the code column: labels are padded and "*= $0600" becomes "* =
        ' $0600". TABLE is used on row 2 before it is defined, so its address $060B needs a later
        ' pass; BNE LOOP at $0606 branches from $0608 to $0602, offset -6, so FA.
        Assert.Equal({"0600|                    * = $0600||",
                      "0600|START               LDX #$03|A2 03|",
                      "0602|LOOP                LDA TABLE,X|BD 0B 06|",
                      "0605|                    DEX|CA|",
                      "0606|                    BNE LOOP|D0 FA|",
                      "0608|                    JMP DONE|4C 0E 06|",
                      "060B|TABLE               .BYTE ""AB"",1|41 42 01|",
                      "060E|DONE                RTS|60|"}, Rows())

        ' Typing a new origin moves every line after it.
        Type(0, "      *= $0700")
        ' DONE moves from $060E to $070E, so JMP DONE's low byte stays 0E and the high byte
        ' becomes 07.
        Assert.Equal("0708", Main.dgvCode(0, 5).Value)
        Assert.Equal("4C 0E 07", Hex(5))
    End Sub

    <Fact>
    Public Sub ALabelRenamedOrCommentedOutNoLongerResolves()
        Load("      *= $0600", "      JMP DONE", "DONE  RTS")
        Type(2, "EXIT  RTS")
        ' With DONE renamed, JMP has no target, so row 1 shows no hex and an error.
        Assert.Equal({"", "mAddress error"}, {Hex(1), Main.dgvCode(3, 1).Value})
        Type(2, "DONE  RTS")
        ' Restored, DONE is at $0603, after the three-byte JMP.
        Assert.Equal("4C 03 06", Hex(1))
        Type(2, "; DONE RTS")
        ' Row 3 is past the last line, so typing there adds a line and compiles again; the
        ' commented-out line must still define no label.
        Type(3, "      NOP")
        Assert.Equal({"", "mAddress error"}, {Hex(1), Main.dgvCode(3, 1).Value})
    End Sub

    <Fact>
    Public Sub FormulasUseLabelsAndVBScriptOperators()
        Load("      *= $1234", "      LDA #LSB HERE", "      LDX #MSB HERE", "      LDY #(HERE - $1230) \ 2",
             "HERE  BNE HERE +")
        ' HERE is at $1234 + 6 = $123A, giving 3A and 12; ($123A - $1230) \ 2 is 10 \ 2 = 5. The
        ' line with a trailing + is then rejected.
        Assert.Equal({"A9 3A", "A2 12", "A0 05"}, {Hex(1), Hex(2), Hex(3)})
        Assert.StartsWith("Not a legal relative mAddress - ", Main.dgvCode(3, 4).Value)
    End Sub

    <Fact>
    Public Sub FindNextReplaceAndReplaceAllOnTheFindReplaceWindow()
        Load("      *= $0600", "      LDA #$01", "      STA $80", "      LDA #$01")
        Dim Find As frmFindReplace = Global.AtariAssembler.My.MyProject.Forms.frmFindReplace
        Find.Show()
        Find.cboFind.Text = "lda"
        Find.btnFindNext.PerformClick()
        ' Find Next searches from the row after the selected one, ignoring case without Match
        ' Case, so "lda" finds rows 1 and 3, then wraps back to 1.
        Assert.Equal(1, Main.dgvCode.CurrentCellAddress.Y)
        Find.btnFindNext.PerformClick()
        Assert.Equal(3, Main.dgvCode.CurrentCellAddress.Y)
        Find.btnFindNext.PerformClick()
        Assert.Equal(1, Main.dgvCode.CurrentCellAddress.Y)
        ' Three searches for the same text keep a single entry in the list.
        Assert.Equal({"lda"}, Find.cboFind.Items.Cast(Of String))

        ' With Match Case ticked the lower-case text is found nowhere, and nothing changes.
        Find.tbsFindReplace.SelectedIndex = 1
        Find.chkMatchCase.Checked = True
        Find.cboReplace.Text = "ldy"
        Find.btnReplace.PerformClick()
        Find.btnReplaceAll.PerformClick()
        Assert.Equal("Data replaced in 0 code lines", Find.lblStatus.Text)
        Assert.Equal({"A9 01", "A9 01"}, {Hex(1), Hex(3)})

        Find.chkMatchCase.Checked = False
        Find.btnReplace.PerformClick()
        ' Only row 3 changes, to LDY #$01 (A0 01); row 1 keeps LDA.
        Assert.Equal({"A9 01", "A0 01"}, {Hex(1), Hex(3)})

        Find.cboFind.Text = "#$01"
        Find.cboReplace.Text = "#$7F"
        Find.btnReplaceAll.PerformClick()
        ' ReplaceAll counts lines changed, and both immediate operands hold "#$01".
        Assert.Equal("Data replaced in 2 code lines", Find.lblStatus.Text)
        Assert.Equal({"A9 7F", "A0 7F"}, {Hex(1), Hex(3)})
    End Sub

    <Fact>
    Public Sub InsertDeleteOpenSaveAndNew()
        Load("      *= $0600", "      LDA #$01", "      STA $80")
        ' With row 2 selected, Insert puts the empty line at Collection position 3, before STA;
        ' TAX fills it, and removing grid row 1 deletes LDA through RowsRemoved, leaving TAX at
        ' $0600 and STA at $0601.
        Main.dgvCode.CurrentCell = Main.dgvCode(1, 2)
        Main.mnuEditInsertLine.PerformClick()
        Type(2, "      TAX")
        Main.dgvCode.Rows.RemoveAt(1)
        Assert.Equal({"0600|                    * = $0600||",
                      "0600|                    TAX|AA|",
                      "0601|                    STA $80|85 80|"}, Rows())

        ' What Save writes, Open reads back as the same listing.
        Dim Saved As String = TempFile()
        Main.SaveFile(Saved)
        Assert.Equal(Rows().Select(Function(Row) Row.Split("|"c)(1)), IO.File.ReadAllLines(Saved).Select(Function(Line) RTrim(Line)))
        Dim Before As String() = Rows()
        Main.mnuFileNew.PerformClick()
        Assert.Equal(0, Main.Lines.Count)
        ' After New there are no lines and the grid shows only its new row.
        Assert.Equal(1, Main.dgvCode.Rows.Count)
        Main.OpenFile(Saved)
        Assert.Equal(Before, Rows())
    End Sub

    <Fact>
    Public Sub HarmlessMistakes()
        Load("      *= $0600", "A     LDA #$01", "      LDA #$02")
        ' "A" is one character, so row 1 fails; row 2 still starts at $0600, so the failed line
        ' takes no bytes.
        Assert.Equal("Labels must be 2 to 16 characters in length", Main.dgvCode(3, 1).Value)
        Assert.Equal("0600", Main.dgvCode(0, 2).Value)

        ' An empty Find text finds nothing and is not kept.
        Dim Find As frmFindReplace = Global.AtariAssembler.My.MyProject.Forms.frmFindReplace
        Find.Show()
        Main.dgvCode.CurrentCell = Main.dgvCode(1, 0)
        Find.btnFindNext.PerformClick()
        Assert.Equal(0, Main.dgvCode.CurrentCellAddress.Y)
        Assert.Empty(Find.cboFind.Items)
    End Sub

    <Fact>
    Public Sub UndoGivesTheEditedRowBackAndScrollsBack()
        Dim Source As New List(Of String) From {"      *= $0600"}
        ' Each LDA # line is two bytes, so row 45 starts at $0600 + 44 * 2 = $0658.
        For Line As Integer = 1 To 60
            Source.Add("      LDA #" & Line)
        Next
        Load(Source.ToArray)
        Dim Before As String() = Rows()
        Main.dgvCode.FirstDisplayedScrollingRowIndex = 40
        Type(45, "      LDA $1234 ; absolute")
        Assert.Equal("0658|                    LDA $1234                ; absolute|AD 34 12|", Rows()(45))
        ' Absolute LDA is three bytes, so row 46 moves from $065A to $065B.
        Assert.Equal("065B", Main.dgvCode(0, 46).Value)
        Main.dgvCode.FirstDisplayedScrollingRowIndex = 0
        Main.mnuEditUndo.PerformClick()
        Assert.Equal(Before, Rows())
        ' Undo scrolls back to the top row saved with the edit, even though the view was moved to
        ' row 0.
        Assert.Equal(40, Main.dgvCode.FirstDisplayedScrollingRowIndex)

        ' With nothing left to undo, Undo does nothing.
        Main.mnuEditUndo.PerformClick()
        Assert.Equal(Before, Rows())
    End Sub

    <Fact>
    Public Sub ReplaceAllChangesAreUndoneOneAtATime()
        Load("      *= $0600", "      LDA #$01", "      STA $80", "      LDA #$01")
        Assert.Equal(2, Main.ReplaceAll("#$01", "#$7F", True))
        ' ReplaceAll adds one undo entry per changed line, newest last, so the first Undo gives
        ' back only row 3.
        Main.mnuEditUndo.PerformClick()
        Assert.Equal({"A9 7F", "A9 01"}, {Hex(1), Hex(3)})
        Main.mnuEditUndo.PerformClick()
        Assert.Equal({"A9 01", "A9 01"}, {Hex(1), Hex(3)})
    End Sub

    <Fact>
    Public Sub StatusBarShowsTheSelectedInstructionsHelp()
        Load("; a comment", "      *= $0600", "LOOP  LDX #$01 ; count", "      lda LOOP")
        Main.dgvCode.CurrentCell = Main.dgvCode(1, 2)
        ' Row 2 starts with the label LOOP, so the instruction is its second word.
        Assert.Equal("LDX: Load X register with an immediate value or from a memory location", Main.lblHelp.Text)
        Main.dgvCode.CurrentCell = Main.dgvCode(1, 3)
        ' The mnemonic is upper-cased before lookup, so "lda" finds LDA.
        Assert.Equal("LDA: Load accumulator with an immediate value or from a memory location", Main.lblHelp.Text)
        Main.dgvCode.CurrentCell = Main.dgvCode(1, 0)
        ' Row 0 holds only a comment, leaving no words before the ";", so the status bar is
        ' emptied.
        Assert.Equal("", Main.lblHelp.Text)
    End Sub

    <Fact>
    Public Sub LoadedEquatesGiveTheirValuesAndTakeTheirNames()
        Load("      *= $0600", "      LDA SAVMSC", "      STA CONSOL", "RTCLOK NOP")
        ' Before any equates are loaded, SAVMSC is undefined.
        Assert.Equal("mAddress error", Main.dgvCode(3, 1).Value)
        Dim Equates As String = TempFile("SAVMSC = $58 ; screen", "; comment", "CONSOL = $D000 + $1A", "RTCLOK = $12", "      *= $0600")
        ' The comment and origin lines are passed over, and $D000 + $1A is worked out to $D01A.
        ' RTCLOK is now an equate, so the program's own RTCLOK label clashes with it and its NOP
        ' gives no hex.
        Main.LoadEquates(Equates)
        Assert.Equal({"0600|                    LDA SAVMSC|A5 58|",
                      "0602|                    STA CONSOL|8D 1A D0|",
                      "0605|RTCLOK              NOP||'RTCLOK' Already exists: Defined as {12} in file: " & IO.Path.GetFileName(Equates)}, Rows().Skip(1))

        ' Loading again with a new value replaces the equate.
        IO.File.WriteAllLines(Equates, {"SAVMSC = $0280"})
        Main.LoadEquates(Equates)
        ' $0280 needs two bytes, so LDA becomes three bytes (AD 80 02) and STA moves from $0602 to
        ' $0603.
        Assert.Equal({"AD 80 02", "0603"}, {Hex(1), Main.dgvCode(0, 2).Value})
    End Sub

    <Fact>
    Public Sub DirectivesAndAddressingModes()
        Load("PTR = $80", "      *= $0600", "      LDA PTR", "      LDA PTR,X", "      LDA $1234,Y", "      LDA (PTR),Y",
             "      ASL A", "      .WORD $1234,DATA", "      .STRING ""HI""", "      .XBYTE X.X....X", "      .DSPACE 2",
             "      .SBYTE ""A "",65", "DATA  .BYTE ""A"",PTR,~101", "      .BYTE 1,$FF")
        ' PTR,X still gives a two-byte operand (BD 80 00). In .XBYTE, X is a 1 bit and . a 0, high
        ' bit first: 10100001 is A1. ~101 is binary 5.
        Assert.Equal({"A5 80", "BD 80 00", "B9 34 12", "B1 80", "0A", "34 12 17 06", "48 49", "A1", "00 00", "21 00 21", "41 80 05", "01 FF"},
                     Rows().Skip(2).Select(Function(Row) Row.Split("|"c)(2)))
        ' DATA's address comes from the sizes 2+3+3+2+1+4+2+1+2+3 = 23 after $0600, which is
        ' $0617; .WORD writes it as 17 06.
        Assert.Equal("0617", Main.dgvCode(0, 12).Value)
    End Sub

End Class
