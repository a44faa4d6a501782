' Loads a vehicle's as-built data from either an XML ".ab" file or a line-based text file, lists
' its modules in a combo box, and draws the chosen module's bytes as hex in a rich text box,
' optionally with a binary row and with matched bits highlighted in red. Each loader fills the
' shared cVehicle and then calls ShowModules, which sorts the vehicle and sets the combo
' selection. That selection change runs ShowNode, which reads the node ID back out of the item
' text and redraws through ShowNodeData. The shown node can be written back in the text format,
' and status messages and module changes reach the host through the two events.
Imports System.IO
Imports System.Xml
Imports FordAsBuiltTool.ABTypes

Friend Class ucLoadedVehicle
    ''' <summary>
    ''' Carries every progress and error message, since loaders and savers catch their exceptions
    ''' and report them here instead of throwing.
    ''' </summary>
    Public Event VehicleStatus(ByVal sStatus As String)
    ''' <summary>
    ''' Raised after each combo selection change with this control's Tag, parsed as an integer, and
    ''' the node ID, so a host with several of these controls can tell which one changed.
    ''' </summary>
    Public Event UpdatedModule(ByVal Index As Integer, ByVal NodeID As UShort)

    ''' <summary>
    ''' Replaced with a fresh instance on each ".ab" load, while text-file loads add modules to
    ''' whatever it already holds.
    ''' </summary>
    Private Vehicle As New cVehicle
    Private fCurrentNode As cNode = Nothing
    ''' <summary>
    ''' When set, ShowNodeData writes a binary row under every hex row.
    ''' </summary>
    Private fBinary As Boolean = False
    ''' <summary>
    ''' Membership test for node ID digits in the text format, so it holds only upper-case hex
    ''' digits and input is upper-cased before the test.
    ''' </summary>
    Private Const HexChars As String = "0123456789ABCDEF"
    ''' <summary>
    ''' Whether the last appended characters were drawn highlighted, so colour is changed only when
    ''' the state flips.
    ''' </summary>
    Private WasHighlit As Boolean = False
    ''' <summary>
    ''' Set by the selection change handler so ShowNodeByID can tell whether setting the index
    ''' already redrew the node.
    ''' </summary>
    Private NodeShown As Boolean = False

    ''' <summary>
    ''' Tracks which section of the XML the reader is inside; a state holds until another recognised
    ''' start element replaces it.
    ''' </summary>
    Private Enum Read_State
        None
        VIN
        VehicleData
        ModuleData
        NodeData
    End Enum

    Private Sub Status(ByVal sStatus As String)
        RaiseEvent VehicleStatus(sStatus)
    End Sub

    Public ReadOnly Property CurrentNode() As cNode
        Get
            Return fCurrentNode
        End Get
    End Property

    ''' <summary>
    ''' Setting it redraws at once, so the display switches between hex-only and hex-plus-binary
    ''' without a reload.
    ''' </summary>
    Public WriteOnly Property Binary() As Boolean
        Set(ByVal value As Boolean)
            fBinary = value
            ShowNode()
        End Set
    End Property

    ''' <summary>
    ''' Advances the reader onto the text of the current element and turns it into bytes two hex
    ''' digits at a time. Odd-length text gets a leading zero, so "ABC" becomes "0ABC" and yields
    ''' 0x0A, 0xBC. A bad pair is reported and skipped, and the loop still removes it, so parsing
    ''' goes on with the rest.
    ''' </summary>
    Private Sub ProcessCode(ByVal Reader As XmlReader, ByVal Datalist As List(Of Byte))
        Dim s As String
        Dim B As Byte

        Reader.Read()
        s = Reader.Value.Trim
        If s.Length Mod 2 > 0 Then
            s = "0" & s
        End If

        While s.Length > 0
            Try
                B = Byte.Parse(s.Substring(0, 2), Globalization.NumberStyles.HexNumber)
                Datalist.Add(B)
            Catch ex As Exception
                Status("Exception: " & ex.Message)
            End Try
            s = s.Remove(0, 2)
        End While
    End Sub

    ''' <summary>
    ''' Walks the XML once as a small state machine: VIN sets the vehicle VIN, CODE under
    ''' VEHICLE_DATA fills vehicle bytes, and under BCE_MODULE or NODEID each DATA label picks the
    ''' module and block/group that the following CODE elements fill.
    ''' </summary>
    Private Sub LoadABFile(ByVal Filename As String)
        Dim CurrentModule As cNode = Nothing
        Dim CurrentData As Node_Data = Nothing
        Dim Block As UShort
        Dim NodeID As UShort
        Dim Group As UShort
        Dim ReadState As Read_State = Read_State.None
        Dim DataLabel As String
        Dim Parms() As String
        Dim ThisElement As String

        Vehicle = New cVehicle
        rtbNodeData.Clear()
        fCurrentNode = Nothing

        Try
            Using Reader As XmlReader = XmlReader.Create(Filename, New XmlReaderSettings With {.IgnoreWhitespace = True})
                While Reader.Read
                    ThisElement = Reader.Name.ToUpper
                    ' Read on every node, including ones that are not DATA elements, because the
                    ' label is only used when ThisElement is DATA.
                    DataLabel = Reader("LABEL")
                    If Reader.IsStartElement Then
                        Select Case ThisElement
                            Case "VIN" : ReadState = Read_State.VIN
                            Case "VEHICLE_DATA" : ReadState = Read_State.VehicleData
                            Case "BCE_MODULE" : ReadState = Read_State.ModuleData
                            Case "NODEID" : ReadState = Read_State.ModuleData
                        End Select

                        Select Case ReadState
                            Case Read_State.VIN
                                ' With whitespace ignored, this read lands on the VIN element's
                                ' text node.
                                Reader.Read()
                                Vehicle.VIN = Reader.Value.Trim
                                Status("Vehicle VIN=" & Vehicle.VIN)

                            Case Read_State.VehicleData
                                If ThisElement = "CODE" Then
                                    ProcessCode(Reader, Vehicle.Data)
                                End If

                            Case Read_State.ModuleData
                                If ThisElement = "DATA" Then
                                    ' A label has the form "node-block-group". The first part is
                                    ' hex and the other two are decimal, so "726-1-2" gives node
                                    ' 726, block 1, group 2.
                                    Parms = DataLabel.Split("-"c)
                                    Try
                                        If Parms.Count() <> 3 Then
                                            Throw New Exception("Data element error")
                                        End If

                                        NodeID = UShort.Parse(Parms(0), Globalization.NumberStyles.HexNumber)
                                        Block = UShort.Parse(Parms(1))
                                        Group = UShort.Parse(Parms(2))

                                        ' The module is looked up again only when the node ID
                                        ' changes, so consecutive labels for one module reuse it.
                                        If (CurrentModule Is Nothing) OrElse (CurrentModule.NodeID <> NodeID) Then
                                            CurrentModule = Vehicle.FindNode(NodeID, True)
                                            Status("New module=" & CurrentModule.NodeID.ToString("X4"))
                                        End If

                                        CurrentData = CurrentModule.FindNodeData(Block, Group, True)

                                    Catch ex As Exception
                                        ' After a bad label both are cleared, so CODE elements are
                                        ' ignored until the next valid DATA label.
                                        CurrentModule = Nothing
                                        CurrentData = Nothing
                                    End Try
                                Else
                                    If ThisElement = "CODE" Then
                                        If Not CurrentData Is Nothing Then
                                            ProcessCode(Reader, CurrentData.Data)
                                        End If
                                    End If
                                End If

                        End Select
                    End If
                End While
            End Using

            ' Passing 0 selects the entry whose node ID is 0, or else the first entry.
            ShowModules(0)

        Catch ex As Exception
            Status("Exception: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same hex-pair conversion as ProcessCode, but on a string that has already been read, here
    ''' the tail of a text-format line.
    ''' </summary>
    Private Sub ProcessData(ByVal Value As String, ByVal Datalist As List(Of Byte))
        Dim B As Byte

        If Value.Length Mod 2 > 0 Then
            Value = "0" & Value
        End If

        While Value.Length > 0
            Try
                B = Byte.Parse(Value.Substring(0, 2), Globalization.NumberStyles.HexNumber)
                Datalist.Add(B)
            Catch ex As Exception
                Status("Exception: " & ex.Message)
            End Try
            Value = Value.Remove(0, 2)
        End While
    End Sub

    ''' <summary>
    ''' Reads a text file where each line is node ID hex digits, a block high character, a block low
    ''' hex digit, a group high character, a group low hex digit, then data bytes in hex. Lines
    ''' starting with ";" are skipped.
    ''' </summary>
    Public Sub LoadABTFile(ByVal Filename As String)
        Dim CurrentModule As cNode = Nothing
        Dim NodeID As UShort = 0
        Dim ThisLine As String
        Dim Value As String
        Dim CurrentData As Node_Data
        Dim Block As UShort
        Dim Group As UShort
        Dim sNodeID As String
        Dim sBlock As String
        Dim sGroup As String
        Dim iBlock_H As Integer
        Dim iGroup_H As Integer

        Try
            Using R As New StreamReader(Filename)
                While Not R.EndOfStream
                    ThisLine = R.ReadLine
                    Value = ThisLine.Trim.ToUpper
                    If Not Value.StartsWith(";") Then
                        sNodeID = String.Empty
                        iBlock_H = 0
                        sBlock = String.Empty
                        iGroup_H = 0
                        sGroup = String.Empty

                        ' The node ID ends at the first non-hex character, which works because the
                        ' block high character always has code 71 or more and so is never in
                        ' HexChars.
                        While (Value.Length > 0) AndAlso (HexChars.Contains(Value(0)))
                            sNodeID &= Value(0)
                            Value = Value.Remove(0, 1)
                        End While

                        If Value.Length > 0 Then
                            ' A character of code 71 adds 0 and each code above it adds 16, so
                            ' code 72 followed by "2" gives block 16 + 2 = 18.
                            iBlock_H = (Asc(Value(0)) - 71) * 16
                            Value = Value.Remove(0, 1)
                        End If
                        If Value.Length > 0 Then
                            sBlock = Value(0)
                            Value = Value.Remove(0, 1)
                        End If
                        If Value.Length > 0 Then
                            iGroup_H = (Asc(Value(0)) - 71) * 16
                            Value = Value.Remove(0, 1)
                        End If
                        If Value.Length > 0 Then
                            sGroup = Value(0)
                            Value = Value.Remove(0, 1)
                        End If

                        If (sNodeID.Length > 0) AndAlso (sBlock.Length > 0) AndAlso (sGroup.Length > 0) Then
                            ' Only the first well-formed line sets the module, and its existing
                            ' data list is emptied so the file replaces it; later lines are stored
                            ' under that module whatever their own prefix.
                            If NodeID = 0 Then
                                NodeID = UShort.Parse(sNodeID, Globalization.NumberStyles.HexNumber)
                                CurrentModule = Vehicle.FindNode(NodeID, True)
                                CurrentModule.DataList.Clear()
                            End If

                            Block = UShort.Parse(sBlock, Globalization.NumberStyles.HexNumber) + iBlock_H
                            Group = UShort.Parse(sGroup, Globalization.NumberStyles.HexNumber) + iGroup_H
                            CurrentData = CurrentModule.FindNodeData(Block, Group, True)

                            ProcessData(Value, CurrentData.Data)
                        Else
                            ' Lines missing any of the node, block or group parts are reported and
                            ' skipped, and loading continues.
                            Status("Parse error: " & ThisLine)
                        End If
                    End If
                End While

                R.Close()
            End Using

            ' This selects the module that was loaded. If no line parsed, NodeID stays 0.
            ShowModules(NodeID)

        Catch ex As Exception
            Status("Exception: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the shown node in the format LoadABTFile reads, mirroring its encoding: block 18 is
    ''' written as Chr(18 \ 16 + 71), that is Chr(72), then "2". Node 726, block 1, group 2 with
    ''' bytes 0x12, 0x34 gives "726", Chr(71), "1", Chr(71), "2", "1234".
    ''' </summary>
    Private Sub SaveABTFile(ByVal Filename As String)
        Dim ThisElement As String
        Dim LastBlock As UShort = 0
        Dim BlockCount As UShort = 1

        MsgBox("This is an experimental function, use at your own risk!", MsgBoxStyle.Exclamation, "Warning")

        Try
            Using W As New StreamWriter(Filename, False)
                For Each cData In CurrentNode.DataList
                    ' A ";Block n" line is written whenever the block changes. The loader skips
                    ' such lines, so they carry no data.
                    If cData.Block <> LastBlock Then
                        W.WriteLine(";Block " & BlockCount.ToString)
                        BlockCount += 1
                        LastBlock = cData.Block
                    End If

                    ThisElement = CurrentNode.NodeID.ToString("X")
                    ThisElement &= Chr(cData.Block \ 16 + 71)
                    ThisElement &= (cData.Block Mod 16).ToString("X")
                    ThisElement &= Chr(cData.Group \ 16 + 71)
                    ThisElement &= (cData.Group Mod 16).ToString("X")

                    For Each Bdata In cData.Data
                        ThisElement &= Bdata.ToString("X2")
                    Next

                    W.WriteLine(ThisElement)
                Next

                W.Close()
            End Using

        Catch ex As Exception
            Status("Exception: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sorts the vehicle and rebuilds the combo list as "ID (name)" entries. The NodeID parameter
    ''' comes in as a node ID and is replaced by the position of the matching entry, which becomes
    ''' the selection.
    ''' </summary>
    Private Sub ShowModules(ByVal NodeID As UShort)
        Dim ModuleName As String

        Vehicle.SortAll()

        cmbModules.Items.Clear()

        For I As Integer = 0 To Vehicle.Nodes.Count - 1
            ModuleName = String.Empty
            With Vehicle.Nodes(I)
                If NodeID = .NodeID Then
                    NodeID = CUShort(I)
                End If
                ' When the dictionary has no name, ModuleName is set to the default for its type
                ' and the entry shows empty parentheses.
                ModuleDictionary.TryGetValue(.NodeID, ModuleName)
                cmbModules.Items.Add(.NodeID.ToString("X") & " (" & ModuleName & ")")
            End With
        Next

        If cmbModules.Items.Count > 0 Then
            ' Setting the index raises SelectedIndexChanged, which draws the selected module and
            ' raises UpdatedModule.
            cmbModules.SelectedIndex = NodeID
        End If

    End Sub

    ''' <summary>
    ''' Pads Convert's shortest binary form to eight digits, so 5 becomes "00000101".
    ''' </summary>
    Private Function BinByte(ByVal B As Byte) As String
        Dim S As String = Convert.ToString(B, 2)

        While S.Length < 8
            S = "0" & S
        End While

        Return S
    End Function

    ''' <summary>
    ''' Selects the last Length characters, colours them red on white or back to the box defaults,
    ''' then collapses the selection so later appends are not left selected.
    ''' </summary>
    Private Sub BackHighlight(ByVal Highlight As Boolean, ByVal Length As Integer)
        With rtbNodeData
            .SelectionStart = .TextLength - Length
            .SelectionLength = Length

            If Highlight Then
                .SelectionColor = Color.White
                .SelectionBackColor = Color.Red
            Else
                .SelectionColor = .ForeColor
                .SelectionBackColor = .BackColor
            End If

            .SelectionLength = 0
        End With

        WasHighlit = Highlight
    End Sub

    ''' <summary>
    ''' Colour is applied only when the highlight state changes, on the assumption that text
    ''' appended to the rich text box carries on the formatting of the characters before it.
    ''' </summary>
    Private Sub AppendText(ByVal S As String, ByVal Highlight As Boolean)
        rtbNodeData.AppendText(S)

        If WasHighlit <> Highlight Then
            BackHighlight(Highlight, S.Length)
        End If

    End Sub

    ''' <summary>
    ''' Draws each block/group as "BB-GG " followed by hex bytes, with a space after every second
    ''' byte. A Match byte with a non-zero high nibble highlights the first hex digit and a non-zero
    ''' low nibble the second, so data 0x3A with match 0x0F shows "3" plain and "A" red. Missing
    ''' Match entries count as zero.
    ''' </summary>
    Private Sub ShowNodeData(ByVal Node As cNode)
        Dim ModuleName As String
        Dim D As String
        Dim B As Byte
        Dim ShowMatch As Byte

        rtbNodeData.Clear()
        ' Resets the colour tracking because Clear removes all formatted text.
        WasHighlit = False

        fCurrentNode = Node

        If Not Node Is Nothing Then
            ModuleName = String.Empty
            ModuleDictionary.TryGetValue(Node.NodeID, ModuleName)

            D = "Module=" & Node.NodeID.ToString("X") & " (" & ModuleName & ")"
            rtbNodeData.AppendText(D & vbCrLf & vbCrLf)

            For Each cData In Node.DataList
                rtbNodeData.AppendText(cData.Block.ToString("00") & "-" & cData.Group.ToString("00") & " ")

                For I As Integer = 0 To cData.Data.Count - 1
                    ShowMatch = 0
                    If I < cData.Match.Count Then
                        ShowMatch = cData.Match(I)
                    End If

                    B = cData.Data(I)
                    D = B.ToString("X2")
                    AppendText(D(0), (ShowMatch And &HF0) > 0)
                    AppendText(D(1), (ShowMatch And &HF) > 0)

                    If I Mod 2 > 0 Then
                        AppendText(" ", False)
                    End If
                Next

                rtbNodeData.AppendText(vbCrLf)

                If fBinary Then
                    For I As Integer = 0 To cData.Data.Count - 1
                        If I = 0 Then
                            ' Six spaces line the binary row up under the "BB-GG " prefix of the
                            ' hex row.
                            rtbNodeData.AppendText("      ")
                        End If
                        ShowMatch = 0
                        If I < cData.Match.Count Then
                            ShowMatch = cData.Match(I)
                        End If
                        D = BinByte(cData.Data(I))
                        For Bit As Integer = 7 To 0 Step -1
                            ' Character 0 of the binary string is bit 7, so Bit sits at index 7 - Bit.
                            AppendText(D(7 - Bit), (ShowMatch And (1 << Bit)) > 0)
                        Next

                        AppendText(" ", False)
                    Next

                    rtbNodeData.AppendText(vbCrLf)
                End If
            Next
        End If

    End Sub

    Private Sub ShowNode()
        Dim Parms() As String
        Dim NodeID As UShort
        Dim Node As cNode

        Try
            ' Any failure here, such as no selected item, leaves the display as it is and reports
            ' nothing.
            Parms = cmbModules.SelectedItem.ToString.Split(" "c)
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            ' The item text starts with the hex node ID before the first space, so "726 (name)"
            ' yields 0x726.
            NodeID = UShort.Parse(Parms(0), Globalization.NumberStyles.HexNumber)
            Node = Vehicle.FindNode(NodeID, True)
            ShowNodeData(Node)

        Catch ex As Exception
            Status("Exception: " & ex.Message)
        End Try
    End Sub

    Private Sub cmbModules_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbModules.SelectedIndexChanged
        ShowNode()
        ' Needs Tag to hold integer text, and relies on ShowNode having set CurrentNode.
        RaiseEvent UpdatedModule(Integer.Parse(Me.Tag.ToString), CurrentNode.NodeID)
        NodeShown = True
    End Sub

    ''' <summary>
    ''' Finds the first entry whose text starts with the ID in hex. If that entry is already
    ''' selected, no change event fires, so NodeShown stays false and the node is drawn directly.
    ''' </summary>
    Public Sub ShowNodeByID(ByVal NodeID As Integer)

        For I As Integer = 0 To cmbModules.Items.Count - 1
            If cmbModules.Items(I).ToString.StartsWith(NodeID.ToString("X")) Then
                NodeShown = False
                cmbModules.SelectedIndex = I
                If Not NodeShown Then ShowNode()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Compares the shown node against another, then redraws so the highlighting reflects the
    ''' node's Match bytes.
    ''' </summary>
    Public Sub MatchNode(ByVal CompareNode As cNode)
        If Not CurrentNode Is Nothing Then
            CurrentNode.CompareData(CompareNode)
            ShowNode()
        End If
    End Sub

    Private Sub btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click
        If dlgOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim Filename As String = dlgOpenFile.FileName

            ' Only a ".ab" extension, in any case, goes to the XML loader; every other file is
            ' read as text. The label updates even if loading failed, because both loaders report
            ' errors through Status.
            If Path.GetExtension(Filename).ToUpper = ".AB" Then
                LoadABFile(Filename)
            Else
                LoadABTFile(Filename)
            End If

            lblLoadedFile.Text = "Last loaded file: " & Path.GetFileName(Filename)
        End If
    End Sub

    ''' <summary>
    ''' Suggests a file name built from VIN, hex node ID and module name, each part only if present,
    ''' for example "726.abt" when there is no VIN and no name.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim NodeFileName As String = String.Empty
        Dim ModuleName As String = String.Empty

        If CurrentNode Is Nothing Then
            Exit Sub
        End If

        If Vehicle.VIN.Length > 0 Then
            NodeFileName = Vehicle.VIN.ToUpper & "_"
        End If
        NodeFileName &= CurrentNode.NodeID.ToString("X")

        ModuleDictionary.TryGetValue(CurrentNode.NodeID, ModuleName)
        If Not String.IsNullOrEmpty(ModuleName) Then
            NodeFileName &= "_" & ModuleName
        End If
        NodeFileName &= ".abt"

        dlgSaveFile.FileName = NodeFileName

        If dlgSaveFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveABTFile(dlgSaveFile.FileName)
        End If
    End Sub

End Class
