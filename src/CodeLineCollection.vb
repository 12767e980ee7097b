''' <summary>
''' Holds a program's source lines in a 1-based Collection behind a zero-based public index, along
''' with the equate table, the opcode table and a list of zero-page opcodes. The constructor builds
''' the opcode table in two passes, first adding each mnemonic with its help text and then filling
''' each addressing mode's hex opcode by mnemonic; only after that does it collect the zero-page
''' codes into ZeroPageList. Add makes this collection each line's Parent. Label, equate and
''' line-address lookups scan the lines or equates in order and report through ByRef arguments or
''' return values. UpdateLinesThatReference recompiles each line whose ReferencesEquate returns True
''' for a given name.
''' </summary>
Public Class CodeLineCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Backing store for the lines, indexed from 1. Remove and Item reach it by adding 1 to the
    ''' zero-based index callers pass, and it can also hold string keys given to Add.
    ''' </summary>
    Private mCol As New Collection

    ''' <summary>
    ''' Searched in list order by RequestEquateAddress; Clear leaves this list untouched.
    ''' </summary>
    Public Equates As New List(Of clsEquate)


    ''' <summary>
    ''' Filled once by the constructor with one entry per mnemonic, each carrying help text and a
    ''' hex opcode string for each addressing mode it supports.
    ''' </summary>
    Public OpCodes As New List(Of clsOpCode)
    ''' <summary>
    ''' Space-separated hex codes of the zero-page, zero-page X and zero-page Y opcodes of the
    ''' entries, built at the end of the constructor after the opcodes are filled in.
    ''' </summary>
    Public ZeroPageList As String = ""


    ''' <summary>
    ''' Parent is set before the insert, so each stored line points back to this collection.
    ''' Collection.Add throws on a duplicate key or when both Before and After are given; in that
    ''' case Parent has already been changed but the line is not stored.
    ''' </summary>
    Public Sub Add(ByRef CLine As CodeLine, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        CLine.Parent = Me
        mCol.Add(CLine, Key, Before, After)
    End Sub

    ''' <summary>
    ''' CheckName and Address are in/out arguments; when no equate name matches, both come back
    ''' exactly as passed in.
    ''' </summary>
    Public Sub RequestEquateAddress(ByRef CheckName As Object, ByRef Address As Object)
        For Each Equate As clsEquate In Equates
            ' After a match, CheckName holds the message text and Address the equate's hex digits,
            ' so the remaining equates compare against that text and the first match wins.
            If CheckName = Equate.Name Then Address = Equate.Address : CheckName = "Defined as {" & Equate.Address & "} in file: " & Equate.Source
        Next
    End Sub

    ''' <summary>
    ''' Computes where Cline starts from the line before it: that line's LineAddress plus the number
    ''' of space-separated groups in its HexCode. For example, a previous line at 4096 with HexCode
    ''' "A9 05" gives 4098. Returns -1 when Cline is the first line, is not stored here, or follows
    ''' a line whose LineAddress is 0 or less.
    ''' </summary>
    Public Function RequestLineAddress(ByRef Cline As CodeLine) As Object
        Dim C As Integer
        ' Starts at 2 because position 1 has no predecessor. Is compares references, so only the
        ' very object stored here matches, not an equal copy.
        For C = 2 To mCol.Count
            If Cline Is mCol(C) Then
                ' A predecessor without a positive address gives -1 rather than an address counted
                ' from 0.
                If mCol(C - 1).LineAddress > 0 Then
                    Return (mCol(C - 1).LineAddress + WordCount(mCol(C - 1).HexCode))
                Else
                    ' This -1 and the one after the loop are the same value, so from the result
                    ' alone a caller cannot tell a line with no usable predecessor from a line
                    ' that is not in the collection.
                    Return -1
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Counts the words in Text. Runs of spaces are first collapsed, so "A9   05" becomes "A9 05",
    ''' Split yields two pieces, UBound is 1 and the count is 2. Text is not trimmed, so a leading
    ''' or trailing space adds one empty piece; an empty string gives 0.
    ''' </summary>
    Private Function WordCount(ByVal Text) As Integer
        ' One Replace pass only shortens a run (four spaces become two), so the loop repeats until
        ' no double space is left.
        Do Until InStr(1, Text, "  ") = 0
            Text = Replace(Text, "  ", " ")
        Loop
        If Text = "" Then Return 0 Else Return UBound(Split(Text, " ")) + 1
    End Function

    ReadOnly Property Count() As Integer
        Get
            Return mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Finds the first line in collection order, other than CurrentCodeLine, whose label equals
    ''' CheckName. On a match, CheckName is overwritten with a message giving that line's 1-based
    ''' position and Address gets its LineAddress. The return value says whether a match was found;
    ''' on False both ByRef arguments are left as passed.
    ''' </summary>
    Function RequestLabelAddress(ByRef CheckName As Object, ByRef Address As Object, ByRef CurrentCodeLine As Object) As Boolean
        Dim Cline As CodeLine
        Dim C As Integer
        For C = 1 To mCol.Count
            Cline = mCol(C)
            ' Skipping the line being resolved means a label resolves only against other lines,
            ' even when CurrentCodeLine carries the same label.
            If Cline Is CurrentCodeLine Then Continue For
            If Cline.HasLable Then
                If Cline.Lable = CheckName Then
                    ' C counts from 1, so the first line reports "Defined at line: 1" even though
                    ' Item reaches it with index 0.
                    CheckName = "Defined at line: " & C
                    Address = Cline.LineAddress
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Index is used as a key when it is not numeric and otherwise as a zero-based position, so a
    ''' numeric-looking key such as "5" is treated as a position. A key that is not present goes
    ''' straight to Collection.Remove, which throws.
    ''' </summary>
    Public Sub Remove(ByVal Index As String)
        If Not IsNumeric(Index) Then
            mCol.Remove(Index)
        Else
            ' The string Index is converted for these comparisons. With three lines, "0" through
            ' "2" pass, while "3" or "-1" fail.
            If Index > Count - 1 Or Index < 0 Then
                ' The message box is the only signal: nothing is removed, no exception is raised
                ' and Count is unchanged.
                MessageBox.Show("Index not valid!")
            Else
                ' Converts to the 1-based position, so Index "0" removes the first line.
                mCol.Remove(CInt(Index) + 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the line at a zero-based index by reading mCol(index + 1), so index 0 gives the
    ''' first line. An index outside 0 to Count-1 shows a message box and returns Nothing, so
    ''' callers have to handle a Nothing result.
    ''' </summary>
    Default ReadOnly Property Item(ByVal index As Integer) As CodeLine
        Get
            If Not IsNumeric(index + 1) Then
                Return mCol(CStr(index))
            Else
                If index > Count - 1 Or index < 0 Then
                    MessageBox.Show("Index not valid!")
                    Return Nothing
                Else
                    Return mCol(index + 1)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empties only the lines. Equates, OpCodes and ZeroPageList keep their contents, and the
    ''' removed lines keep their Parent reference.
    ''' </summary>
    Public Sub Clear()
        mCol.Clear()
    End Sub

    ''' <summary>
    ''' Visits every line in collection order and calls CompileLine on each one whose
    ''' ReferencesEquate reports the given name, so lines that use that equate are compiled again.
    ''' </summary>
    Public Sub UpdateLinesThatReference(ByVal EquateName As String)
        For Each Cline As CodeLine In mCol
            If Cline.ReferencesEquate(EquateName) Then Cline.CompileLine()
        Next
    End Sub

    ''' <summary>
    ''' First pass of the opcode table: one clsOpCode per mnemonic with its help text, in
    ''' alphabetical order. The Select Case below fills in opcodes by matching Mnemonic text, so a
    ''' new mnemonic needs an entry in both places; otherwise none of its modes are filled in here.
    ''' </summary>
    Public Sub New()
        Dim newOp As New clsOpCode
        newOp.Mnemonic = "ADC"
        newOp.Help = "Add Memory to Accumulator with Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "AND"
        newOp.Help = "Bitwise AND Memory to Accumulator with Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "ASL"
        newOp.Help = "Shift  shifts all bits left one position. 0 is shifted into bit 0 and the original bit 7 is shifted into the Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BCC"
        newOp.Help = "Branch if the carry flag is clear"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BCS"
        newOp.Help = "Branch if the carry flag is set"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BEQ"
        newOp.Help = "Branch if the result is zero"
        OpCodes.Add(newOp)

        ' BGE and BLT get their own entries and help text, but the Select Case below gives them
        ' the same relative opcodes as BCS and BCC.
        newOp = New clsOpCode
        newOp.Mnemonic = "BGE"
        newOp.Help = "Branch if the result is greater than. Same as BCS"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BIT"
        newOp.Help = "Test bits in memory with the accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BLT"
        newOp.Help = "Branch if the results is less than. Same as BCC"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BMI"
        newOp.Help = "Branch if the result is minus"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BNE"
        newOp.Help = "Branch if the result is not zero"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BPL"
        newOp.Help = "Branch if the result is plus"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BRK"
        newOp.Help = "Unconditional break"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BVC"
        newOp.Help = "Branch if the overflow flag is clear"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "BVS"
        newOp.Help = "Branch if the overflow flag is set"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CLC"
        newOp.Help = "Clear the carry flag"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CLD"
        newOp.Help = "Clear the decimal mode flag"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CLI"
        newOp.Help = "Clear the interupt disable bit"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CLV"
        newOp.Help = "Clear the overflow flag"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CMP"
        newOp.Help = "Compare memory and accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CPX"
        newOp.Help = "Compare memory and X register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "CPY"
        newOp.Help = "Compare memory and Y register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "DEC"
        newOp.Help = "Decrement memory or the accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "DEX"
        newOp.Help = "Decrement the X register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "DEY"
        newOp.Help = "Decrement the Y register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "EOR"
        newOp.Help = "Bitwise exclusive or memeory or the accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "INC"
        newOp.Help = "Increment memory or the accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "INX"
        newOp.Help = "Increment the X register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "INY"
        newOp.Help = "Increment the Y register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "JMP"
        newOp.Help = "Jump to location"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "JSR"
        newOp.Help = "Jump to subroutine"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "LDA"
        newOp.Help = "Load accumulator with an immediate value or from a memory location"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "LDX"
        newOp.Help = "Load X register with an immediate value or from a memory location"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "LDY"
        newOp.Help = "Load Y register with an immediate value or from a memory location"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "LSR"
        newOp.Help = "Logical shift all bits right one position. 0 is shifted into bit 7 and the original bit 0 is shifted into the Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "NOP"
        newOp.Help = "No operation"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "ORA"
        newOp.Help = "Bitwise or with accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "PHA"
        newOp.Help = "Push accumulator status to stack"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "PHP"
        newOp.Help = "Push processor to stack"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "PLA"
        newOp.Help = "Pull accumulator from stack"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "PLP"
        newOp.Help = "Pull processor status from stack"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "ROL"
        newOp.Help = "Rotate all bits left one position. The Carry is shifted into bit 0 and the original bit 7 is shifted into the Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "ROR"
        newOp.Help = "Rotate all bits right one position. The Carry is shifted into bit 7 and the original bit 0 is shifted into the Carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "RTI"
        newOp.Help = "Return from interupt"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "RTS"
        newOp.Help = "Return from subroutine"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "SBC"
        newOp.Help = "Subtract with carry"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "SEC"
        newOp.Help = "Set the carry the flag"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "SED"
        newOp.Help = "Set the decimal mode flag"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "SEI"
        newOp.Help = "Set the interrupt flag "
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "STA"
        newOp.Help = "Store the accumulator to memory"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "STX"
        newOp.Help = "Store the X register to memory"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "STY"
        newOp.Help = "Store the Y register to memory"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TAX"
        newOp.Help = "Transfer the accumulator to the X register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TAY"
        newOp.Help = "Transfer the accumulator to the Y register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TSX"
        newOp.Help = "Transfer stack pointer to the X register"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TXA"
        newOp.Help = "Transfer the X register to the accumulator"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TXS"
        newOp.Help = "Transfer the X register to the stack pointer"
        OpCodes.Add(newOp)

        newOp = New clsOpCode
        newOp.Mnemonic = "TYA"
        newOp.Help = "Transfer the Y register to the accumulator"
        OpCodes.Add(newOp)

        ' Second pass: each mnemonic's Case sets hex opcodes only for the addressing modes named
        ' in it, and modes it does not name keep whatever value clsOpCode gave them. This pass has
        ' to finish before ZeroPageList is built.
        For Each Op As clsOpCode In OpCodes
            With Op
                Select Case .Mnemonic
                    Case "ADC"
                        With Op
                            .Immediate.OpCode = "69"
                            .Zero_Page.OpCode = "65"
                            .Zero_Page_X.OpCode = "75"
                            .Absolute.OpCode = "6D"
                            .Absolute_X.OpCode = "7D"
                            .Absolute_Y.OpCode = "79"
                            .Indirect_X.OpCode = "61"
                            .Indirect_Y.OpCode = "71"
                        End With
                    Case "AND"
                        With Op
                            .Immediate.OpCode = "29"
                            .Zero_Page.OpCode = "25"
                            .Zero_Page_X.OpCode = "35"
                            .Absolute.OpCode = "2D"
                            .Absolute_X.OpCode = "3D"
                            .Absolute_Y.OpCode = "39"
                            .Indirect_X.OpCode = "21"
                            .Indirect_Y.OpCode = "31"
                        End With
                    ' ASL, LSR, ROL and ROR are the only entries that set the Accumulator mode.
                    Case "ASL"
                        With Op
                            .Accumulator.OpCode = "0A"
                            .Zero_Page.OpCode = "06"
                            .Zero_Page_X.OpCode = "16"
                            .Absolute.OpCode = "0E"
                            .Absolute_X.OpCode = "1E"
                        End With
                    ' A single Case covers both names, so BCC and BLT share one relative opcode,
                    ' and BCS and BGE below share theirs the same way.
                    Case "BCC", "BLT"
                        With Op
                            .Relative.OpCode = "90"
                        End With
                    Case "BCS", "BGE"
                        With Op
                            .Relative.OpCode = "B0"
                        End With
                    Case "BEQ"
                        With Op
                            .Relative.OpCode = "F0"
                        End With
                    Case "BIT"
                        With Op
                            .Zero_Page.OpCode = "24"
                            .Absolute.OpCode = "2C"
                        End With
                    Case "BMI"
                        With Op
                            .Relative.OpCode = "30"
                        End With
                    Case "BNE"
                        With Op
                            .Relative.OpCode = "D0"
                        End With
                    Case "BPL"
                        With Op
                            .Relative.OpCode = "10"
                        End With
                    ' Operand-less instructions such as BRK set only the Implied mode.
                    Case "BRK"
                        With Op
                            .Implied.OpCode = "00"
                        End With
                    Case "BVC"
                        With Op
                            .Relative.OpCode = "50"
                        End With
                    Case "BVS"
                        With Op
                            .Relative.OpCode = "70"
                        End With
                    Case "CLC"
                        With Op
                            .Implied.OpCode = "18"
                        End With
                    Case "CLD"
                        With Op
                            .Implied.OpCode = "D8"
                        End With
                    Case "CLI"
                        With Op
                            .Implied.OpCode = "58"
                        End With
                    Case "CLV"
                        With Op
                            .Implied.OpCode = "B8"
                        End With
                    Case "CMP"
                        With Op
                            .Immediate.OpCode = "C9"
                            .Zero_Page.OpCode = "C5"
                            .Zero_Page_X.OpCode = "D5"
                            .Absolute.OpCode = "CD"
                            .Absolute_X.OpCode = "DD"
                            .Absolute_Y.OpCode = "D9"
                            .Indirect_X.OpCode = "C1"
                            .Indirect_Y.OpCode = "D1"
                        End With
                    Case "CPX"
                        With Op
                            .Immediate.OpCode = "E0"
                            .Zero_Page.OpCode = "E4"
                            .Absolute.OpCode = "EC"
                        End With
                    Case "CPY"
                        With Op
                            .Immediate.OpCode = "C0"
                            .Zero_Page.OpCode = "C4"
                            .Absolute.OpCode = "CC"
                        End With
                    Case "DEC"
                        With Op
                            .Zero_Page.OpCode = "C6"
                            .Zero_Page_X.OpCode = "D6"
                            .Absolute.OpCode = "CE"
                            .Absolute_X.OpCode = "DE"
                        End With
                    Case "DEX"
                        With Op
                            .Implied.OpCode = "CA"
                        End With
                    Case "DEY"
                        With Op
                            .Implied.OpCode = "88"
                        End With
                    Case "EOR"
                        With Op
                            .Immediate.OpCode = "49"
                            .Zero_Page.OpCode = "45"
                            .Zero_Page_X.OpCode = "55"
                            .Absolute.OpCode = "4D"
                            .Absolute_X.OpCode = "5D"
                            .Absolute_Y.OpCode = "59"
                            .Indirect_X.OpCode = "41"
                            .Indirect_Y.OpCode = "51"
                        End With
                    Case "INC"
                        With Op
                            .Zero_Page.OpCode = "E6"
                            .Zero_Page_X.OpCode = "F6"
                            .Absolute.OpCode = "EE"
                            .Absolute_X.OpCode = "FE"
                        End With
                    Case "INX"
                        With Op
                            .Implied.OpCode = "E8"
                        End With
                    Case "INY"
                        With Op
                            .Implied.OpCode = "C8"
                        End With
                    ' JMP is the only entry that sets plain Indirect; the other entries with
                    ' indirect forms use Indirect_X or Indirect_Y.
                    Case "JMP"
                        With Op
                            .Absolute.OpCode = "4C"
                            .Indirect.OpCode = "6C"
                        End With
                    Case "JSR"
                        With Op
                            .Absolute.OpCode = "20"
                        End With
                    Case "LDA"
                        With Op
                            .Immediate.OpCode = "A9"
                            .Zero_Page.OpCode = "A5"
                            .Zero_Page_X.OpCode = "B5"
                            .Absolute.OpCode = "AD"
                            .Absolute_X.OpCode = "BD"
                            .Absolute_Y.OpCode = "B9"
                            .Indirect_X.OpCode = "A1"
                            .Indirect_Y.OpCode = "B1"
                        End With
                    ' LDX and STX are the only entries that set Zero_Page_Y, the third mode
                    ' gathered into ZeroPageList.
                    Case "LDX"
                        With Op
                            .Immediate.OpCode = "A2"
                            .Zero_Page.OpCode = "A6"
                            .Zero_Page_Y.OpCode = "B6"
                            .Absolute.OpCode = "AE"
                            .Absolute_Y.OpCode = "BE"
                        End With
                    Case "LDY"
                        With Op
                            .Immediate.OpCode = "A0"
                            .Zero_Page.OpCode = "A4"
                            .Zero_Page_X.OpCode = "B4"
                            .Absolute.OpCode = "AC"
                            .Absolute_X.OpCode = "BC"
                        End With
                    Case "LSR"
                        With Op
                            .Accumulator.OpCode = "4A"
                            .Zero_Page.OpCode = "46"
                            .Zero_Page_X.OpCode = "56"
                            .Absolute.OpCode = "4E"
                            .Absolute_X.OpCode = "5E"
                        End With
                    Case "NOP"
                        With Op
                            .Implied.OpCode = "EA"
                        End With
                    Case "ORA"
                        With Op
                            .Immediate.OpCode = "09"
                            .Zero_Page.OpCode = "05"
                            .Zero_Page_X.OpCode = "15"
                            .Absolute.OpCode = "0D"
                            .Absolute_X.OpCode = "1D"
                            .Absolute_Y.OpCode = "19"
                            .Indirect_X.OpCode = "01"
                            .Indirect_Y.OpCode = "11"
                        End With
                    Case "PHA"
                        With Op
                            .Implied.OpCode = "48"
                        End With
                    Case "PHP"
                        With Op
                            .Implied.OpCode = "08"
                        End With
                    Case "PLA"
                        With Op
                            .Implied.OpCode = "68"
                        End With
                    Case "PLP"
                        With Op
                            .Implied.OpCode = "28"
                        End With
                    Case "ROL"
                        With Op
                            .Accumulator.OpCode = "2A"
                            .Zero_Page.OpCode = "26"
                            .Zero_Page_X.OpCode = "36"
                            .Absolute.OpCode = "2E"
                            .Absolute_X.OpCode = "3E"
                        End With
                    Case "ROR"
                        With Op
                            .Accumulator.OpCode = "6A"
                            .Zero_Page.OpCode = "66"
                            .Zero_Page_X.OpCode = "76"
                            .Absolute.OpCode = "6E"
                            .Absolute_X.OpCode = "7E"
                        End With
                    Case "RTI"
                        With Op
                            .Implied.OpCode = "40"
                        End With
                    Case "RTS"
                        With Op
                            .Implied.OpCode = "60"
                        End With
                    Case "SBC"
                        With Op
                            .Immediate.OpCode = "E9"
                            .Zero_Page.OpCode = "E5"
                            .Zero_Page_X.OpCode = "F5"
                            .Absolute.OpCode = "ED"
                            .Absolute_X.OpCode = "FD"
                            .Absolute_Y.OpCode = "F9"
                            .Indirect_X.OpCode = "E1"
                            .Indirect_Y.OpCode = "F1"
                        End With
                    Case "SEC"
                        With Op
                            .Implied.OpCode = "38"
                        End With
                    Case "SED"
                        With Op
                            .Implied.OpCode = "F8"
                        End With
                    Case "SEI"
                        With Op
                            .Implied.OpCode = "78"
                        End With
                    ' STA, STX and STY set no Immediate opcode.
                    Case "STA"
                        With Op
                            .Zero_Page.OpCode = "85"
                            .Zero_Page_X.OpCode = "95"
                            .Absolute.OpCode = "8D"
                            .Absolute_X.OpCode = "9D"
                            .Absolute_Y.OpCode = "99"
                            .Indirect_X.OpCode = "81"
                            .Indirect_Y.OpCode = "91"
                        End With
                    Case "STX"
                        With Op
                            .Zero_Page.OpCode = "86"
                            .Zero_Page_Y.OpCode = "96"
                            .Absolute.OpCode = "8E"
                        End With
                    Case "STY"
                        With Op
                            .Zero_Page.OpCode = "84"
                            .Zero_Page_X.OpCode = "94"
                            .Absolute.OpCode = "8C"
                        End With
                    Case "TAX"
                        With Op
                            .Implied.OpCode = "AA"
                        End With
                    Case "TAY"
                        With Op
                            .Implied.OpCode = "A8"
                        End With
                    Case "TSX"
                        With Op
                            .Implied.OpCode = "BA"
                        End With
                    Case "TXA"
                        With Op
                            .Implied.OpCode = "8A"
                        End With
                    Case "TXS"
                        With Op
                            .Implied.OpCode = "9A"
                        End With
                    Case "TYA"
                        With Op
                            .Implied.OpCode = "98"
                        End With
                End Select
            End With
        Next

        ' Runs after the Select Case so the zero-page opcodes are already set when collected. For
        ' each mnemonic in OpCodes order, the Zero_Page, Zero_Page_X and Zero_Page_Y codes are
        ' appended in turn, and Trim drops the leading separator on the first append, so the list
        ' begins "65 75" from ADC.
        For Each Op As clsOpCode In OpCodes
            ' When an appended mode's opcode is blank, Trim also strips the separator just added,
            ' so unset modes leave no extra spaces between codes.
            ZeroPageList = Trim(ZeroPageList & " " & Op.Zero_Page.OpCode)
            ZeroPageList = Trim(ZeroPageList & " " & Op.Zero_Page_X.OpCode)
            ZeroPageList = Trim(ZeroPageList & " " & Op.Zero_Page_Y.OpCode)
        Next
    End Sub
End Class
