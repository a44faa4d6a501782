Imports System.Reflection
Imports FordAsBuiltTool

''' <summary>
''' The jobs of the main window, run through frmMain and its two panes as the program joins them.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Appears in the status line after a load and begins every default save file name the tests
    ''' check.
    ''' </summary>
    Private Const VIN As String = "1FTFW1ET5DFA12345"
    ''' <summary>
    ''' Lists 7E0 before 726, yet LoadsFactoryFile expects 726 first in the module list. The test
    ''' also expects the FFFF code under the two-part label 726-02 to stay out of the data box.
    ''' </summary>
    Private Const AB As String = "<?xml version=""1.0""?><AS_BUILT_DATA><VEHICLE><VIN>" & VIN & "</VIN><VEHICLE_DATA><CODE>0A1B</CODE></VEHICLE_DATA>" &
        "<BCE_MODULE><DATA LABEL=""7E0-01-01""><CODE>1234</CODE><CODE>56AB</CODE></DATA>" &
        "<DATA LABEL=""726-01-01""><CODE>2A2A</CODE><CODE>2A2A</CODE><CODE>2A9F</CODE></DATA>" &
        "<DATA LABEL=""726-02""><CODE>FFFF</CODE></DATA>" &
        "<DATA LABEL=""726-17-02""><CODE>0102</CODE></DATA></BCE_MODULE></VEHICLE></AS_BUILT_DATA>"

    ''' <summary>
    ''' Show raises the form's Load event, and DoEvents pumps pending messages, so the panes are set
    ''' up before a test drives them.
    ''' </summary>
    Private Shared Function NewMain() As frmMain
        Dim F As New frmMain
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    Private Shared Sub CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object)
        ' Finds only non-public instance methods. If the name is wrong, GetMethod returns Nothing
        ' and Invoke then fails with a NullReferenceException, not a clear error.
        Target.GetType.GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Target, Args)
    End Sub

    Private Shared Function TempFile(ByVal Extension As String) As String
        ' A new GUID keeps every path distinct but creates no file.
        ' FilesThatCannotBeReadReportAnExceptionAndTheProgramGoesOn relies on this to get an .abt
        ' path that does not exist.
        Return Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & Extension)
    End Function

    Private Shared Function WriteFile(ByVal Extension As String, ByVal Text As String) As String
        Dim sFile As String = TempFile(Extension)
        File.WriteAllText(sFile, Text)
        Return sFile
    End Function

    ''' <summary>
    ''' Loads Text into Pane as a factory .ab file, as btnLoad_Click does for that extension.
    ''' </summary>
    Private Shared Sub LoadAB(ByVal Pane As Object, ByVal Text As String)
        CallPrivate(Pane, "LoadABFile", WriteFile(".ab", Text))
    End Sub

    ''' <summary>
    ''' Runs Action while a timer answers every modal box that it opens with Cancel.
    ''' </summary>
    Private Shared Sub DismissingDialogs(ByVal Action As Action)
        ' A Windows Forms timer ticks on the UI thread. It therefore runs inside the message loop
        ' of any ShowDialog that Action opens. The Using block disposes the timer once Action
        ' returns.
        Using T As New Timer With {.Interval = 200}
            AddHandler T.Tick, Sub()
                                   ' ToList takes a snapshot first, so closing dialogs does not
                                   ' change the collection while it is being walked.
                                   For Each Dialog In Application.OpenForms.Cast(Of Form).Where(Function(Form) Form.Modal).ToList
                                       Dialog.DialogResult = DialogResult.Cancel
                                   Next
                               End Sub
            T.Start()
            Action()
        End Using
    End Sub

    ''' <summary>
    ''' True when the character at Index of the data box is marked in white. Mono keeps one
    ''' SelectionBackColor for the whole box, so the red behind it cannot be read back per character.
    ''' </summary>
    Private Shared Function Marked(ByVal Box As RichTextBox, ByVal Index As Integer) As Boolean
        ' SelectionColor reads the foreground of the one selected character, which is per
        ' character even on Mono.
        Box.Select(Index, 1)
        Return Box.SelectionColor = Color.White
    End Function

    <Fact>
    Public Sub LoadsFactoryFile()
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, AB)

            Assert.Contains("Vehicle VIN=" & VIN, F.txtStatus.Text)
            ' The status reports the module as 0726, though the list shows it as 726.
            Assert.Contains("New module=0726", F.txtStatus.Text)
            Dim Items = F.ucLoadedVehicle1.cmbModules.Items.Cast(Of String).ToList
            Assert.Equal(2, Items.Count)
            Assert.StartsWith("726 (", Items(0))
            Assert.StartsWith("7E0 (", Items(1))
            ' The block row shows only the label after the module part, followed by the codes of
            ' the first listed module, 726.
            Assert.Contains("01-01 2A2A 2A2A 2A9F", F.ucLoadedVehicle1.rtbNodeData.Text)
            Assert.DoesNotContain("FFFF", F.ucLoadedVehicle1.rtbNodeData.Text)

            ' Adding line breaks and indentation between tags must give the same text, so
            ' whitespace between elements does not change the parse.
            LoadAB(F.ucLoadedVehicle2, AB.Replace("><", ">" & vbCrLf & "  <"))
            Assert.Equal(F.ucLoadedVehicle1.rtbNodeData.Text, F.ucLoadedVehicle2.rtbNodeData.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LoadsAbtFileIntoItsModule()
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, AB)
            F.ucLoadedVehicle1.cmbModules.SelectedIndex = 1
            ' The data row differs from AB in one digit, 2A2A becoming 2A2B. The ";" line is
            ' skipped silently, and XYZ is reported as a parse error.
            F.ucLoadedVehicle1.LoadABTFile(WriteFile(".abt", ";Block 1" & vbCrLf & "726G1G12A2B2A2A2A9F" & vbCrLf & "XYZ" & vbCrLf))

            Assert.StartsWith("726 (", F.ucLoadedVehicle1.cmbModules.SelectedItem.ToString)
            Assert.Contains("01-01 2A2B 2A2A 2A9F", F.ucLoadedVehicle1.rtbNodeData.Text)
            ' The 17-02 block is gone, so loading the .abt replaces the module's blocks rather
            ' than merging them.
            Assert.DoesNotContain("17-02", F.ucLoadedVehicle1.rtbNodeData.Text)
            Assert.Contains("Parse error: XYZ", F.txtStatus.Text)
            Assert.DoesNotContain("Block", F.txtStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectingAModuleMovesTheOtherPaneAndMarksDifferingDigits()
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, AB)
            ' The panes differ only in the last digit, 56AB against 56AC.
            LoadAB(F.ucLoadedVehicle2, AB.Replace("56AB", "56AC"))
            ' Only pane 2 is changed, yet both boxes must show 7E0 afterwards.
            F.ucLoadedVehicle2.cmbModules.SelectedIndex = 1

            For Each Box In {F.ucLoadedVehicle1.rtbNodeData, F.ucLoadedVehicle2.rtbNodeData}
                Assert.StartsWith("Module=7E0", Box.Text)
                ' "01-01 1234 56A" is 14 characters long. So Row+14 is the differing B or C and
                ' must be marked, Row+13 is the shared A, and Row+6 is the first digit of the
                ' equal 1234.
                Dim Row As Integer = Box.Text.IndexOf("01-01 1234 56A")
                Assert.True(Marked(Box, Row + 14))
                Assert.False(Marked(Box, Row + 13))
                Assert.False(Marked(Box, Row + 6))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ShowBinaryAddsABinaryRowUnderEachBlock()
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, AB)
            F.chkBinary.Checked = True

            Dim Lines = F.ucLoadedVehicle1.rtbNodeData.Lines
            Dim Row As Integer = Array.FindIndex(Lines, Function(L) L.StartsWith("01-01 "))
            ' Each of the six bytes 2A 2A 2A 2A 2A 9F becomes eight bits. The six-space indent
            ' matches the width of "01-01 ".
            Assert.Equal("      00101010 00101010 00101010 00101010 00101010 10011111 ", Lines(Row + 1))
            ' Row+2 is the 17-02 row, so its binary row 01 02 is at Row+3.
            Assert.Equal("      00000001 00000010 ", Lines(Row + 3))
        End Using
    End Sub

    <Fact>
    Public Sub SavedModuleLoadsBackIntoTheOtherPane()
        Dim sFile As String = TempFile(".abt")
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, AB)
            ' Cancelling the save dialog still leaves the default name that the click put into
            ' FileName.
            DismissingDialogs(Sub() CallPrivate(F.ucLoadedVehicle1, "btnSave_Click", Nothing, EventArgs.Empty))
            Assert.StartsWith(VIN & "_726", F.ucLoadedVehicle1.dlgSaveFile.FileName)
            DismissingDialogs(Sub() CallPrivate(F.ucLoadedVehicle1, "SaveABTFile", sFile))

            ' The 17-02 block must be written with its data 0102.
            Assert.Contains("726H1G2" & "0102", File.ReadAllText(sFile))
            F.ucLoadedVehicle2.LoadABTFile(sFile)
            Assert.Equal(F.ucLoadedVehicle1.rtbNodeData.Text, F.ucLoadedVehicle2.rtbNodeData.Text)
            Assert.Contains("17-02 0102", F.ucLoadedVehicle2.rtbNodeData.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ModulesAreNamedFromTheIniFileBesideTheProgram()
        Using F = NewMain()
            ' Adds a module, 7AB, that gets no name in the list.
            LoadAB(F.ucLoadedVehicle1, AB.Replace("</BCE_MODULE>", "<DATA LABEL=""7AB-01-01""><CODE>00</CODE></DATA></BCE_MODULE>"))

            ' The list is sorted by address, and a module with no name keeps empty parentheses.
            Assert.Equal({"726 (BCM)", "7AB ()", "7E0 (PCM)"}, F.ucLoadedVehicle1.cmbModules.Items.Cast(Of String))
            Assert.StartsWith("Module=726 (BCM)", F.ucLoadedVehicle1.rtbNodeData.Text)
            DismissingDialogs(Sub() CallPrivate(F.ucLoadedVehicle1, "btnSave_Click", Nothing, EventArgs.Empty))
            Assert.Equal(VIN & "_726_BCM.abt", F.ucLoadedVehicle1.dlgSaveFile.FileName)

            F.ucLoadedVehicle1.cmbModules.SelectedIndex = 1
            DismissingDialogs(Sub() CallPrivate(F.ucLoadedVehicle1, "btnSave_Click", Nothing, EventArgs.Empty))
            ' When the name is empty, no underscore or name is added to the file name.
            Assert.Equal(VIN & "_7AB.abt", F.ucLoadedVehicle1.dlgSaveFile.FileName)
        End Using
    End Sub

    <Fact>
    Public Sub FilesThatCannotBeReadReportAnExceptionAndTheProgramGoesOn()
        Using F = NewMain()
            LoadAB(F.ucLoadedVehicle1, "not xml")
            F.ucLoadedVehicle2.LoadABTFile(TempFile(".abt"))
            ' The malformed XML and the missing .abt file each add exactly one "Exception: " line.
            Assert.Equal(2, F.txtStatus.Lines.Count(Function(L) L.StartsWith("Exception: ")))

            LoadAB(F.ucLoadedVehicle1, AB)
            ' After a failed load the same pane still loads normally and shows the two modules.
            Assert.Equal(2, F.ucLoadedVehicle1.cmbModules.Items.Count)
        End Using
    End Sub

End Class
