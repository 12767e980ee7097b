''' <summary>
''' One CodeLine after an origin, compiled again and again with new text, as frmMain does when a
''' line is edited.
''' </summary>
Public Class CodeLineTests

    ''' <summary>
    ''' Program holds the origin line at index 0 and Line at index 1, so every address Line gets
    ''' follows from the origin's $0600.
    ''' </summary>
    Private ReadOnly Program As New CodeLineCollection
    Private ReadOnly Line As New CodeLine

    Public Sub New()
        Program.Add(New CodeLine With {.CodeLine = "      *= $0600"})
        ' The origin is compiled once here; the tests recompile only Line, so its address stays
        ' $0600 throughout.
        Program(0).CompileLine()
        Program.Add(Line)
    End Sub

    ''' <summary>
    ''' Text is set before CompileLine, as in frmMain's edit path, and every call reuses the same
    ''' Line object.
    ''' </summary>
    Private Sub Compile(Code As String)
        Line.CodeLine = Code
        Line.CompileLine()
    End Sub

    <Fact>
    Public Sub RecompileKeepsNothingFromThePreviousText()
        Compile("      LDA #$300 ; c1")
        Assert.True(Line.HasError)
        Compile("      NOP")
        Assert.Equal({"", "EA"}, {Line.CompileError, Line.HexCode})
        Compile("      LDA #$31")
        Assert.Equal("A9 31", Line.HexCode)
        Assert.DoesNotContain("; c1", Line.CodeLine)
        Compile("LBL")
        Assert.Equal({"", ""}, {Line.CompileError, Line.HexCode})
    End Sub

    <Fact>
    Public Sub IndirectFormsAreOpcodeAndPointer()
        Compile("      LDA ($80,X)")
        Assert.Equal("A1 80", Line.HexCode)
        Compile("      STA ($80,X)")
        Assert.Equal("81 80", Line.HexCode)
        Compile("      JMP ($1234)")
        Assert.Equal("6C 34 12", Line.HexCode)
        Compile("      JMP ($80)")
        ' A one-byte pointer still gets a two-byte operand here, high byte 00.
        Assert.Equal("6C 80 00", Line.HexCode)
    End Sub

    <Fact>
    Public Sub BranchesReach128BytesBackAnd127Ahead()
        ' Line is at $0600 and a branch is two bytes, so offsets count from $0602: $0601 gives -1
        ' (FF), $0681 gives 127 (7F), $0582 gives -128 (80), and $0682 and $0581 are each one past
        ' the range.
        Compile("      BEQ $0601")
        Assert.Equal("F0 FF", Line.HexCode)
        Compile("      BNE $0681")
        Assert.Equal("D0 7F", Line.HexCode)
        Compile("      BNE $0582")
        Assert.Equal("D0 80", Line.HexCode)
        For Each Target As String In {"$0682", "$0581"}
            Compile("      BNE " & Target)
            Assert.Equal({"Relative mAddress outside +/-127 range", ""}, {Line.CompileError, Line.HexCode})
        Next
    End Sub

    <Fact>
    Public Sub BadOperandsFailWithAMessage()
        Compile("      .BYTE 1,""")
        Assert.Equal("Cannot find the end of a quote enclosed string", Line.CompileError)
        Compile("      JMP (NOWHERE)")
        Assert.Equal("Invalid indirect mAddress", Line.CompileError)
    End Sub

End Class
