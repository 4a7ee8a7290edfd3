''' <summary>
''' The add-in's jobs as Word's stand-in runs them: Word loads Connect and opens a document, and the
''' writer clicks Editor and works in the edit box. Each test starts with fresh Editor output.
''' </summary>
Public Class ConnectTests
    Implements IDisposable

    Private ReadOnly draftPath As String = Path.GetTempPath() & "DRAFT Output.txt"
    Private ReadOnly documentPath As String = Path.GetTempPath() & "Essay.docx"
    Private ReadOnly word As Word.Application

    Public Sub New()
        Helper.ApplicationOpen = False
        Helper.EndOfFile = False
        Helper.Counter = 0
        File.Delete(Path.GetTempPath() & "EditBox_Log.txt")
        File.WriteAllText(documentPath, "The committee met in order to discuss the budget. The plan is very unique.")
        File.WriteAllText(Helper.DocFilePath, "in order to" & vbTab & "Wordy." & vbCrLf & "very unique" & vbTab & "No degree.")
        File.WriteAllText(draftPath, "The committee met in order to discuss the budget." & vbCrLf & "The plan is very unique.")
        word = New Word.Application("EditBox.Connect")
        word.Open(documentPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        word.ActiveWindow.Dispose()
    End Sub

    Private Function EditorButtons() As List(Of ToolStripItem)
        Return word.ActiveWindow.Controls.OfType(Of ToolStrip)().SelectMany(Function(bar) bar.Items.Cast(Of ToolStripItem)()).Where(Function(item) item.Text = "Editor").ToList()
    End Function

    Private Function MenuButton() As ToolStripItem
        Return EditorButtons().OfType(Of ToolStripMenuItem)().Single()
    End Function

    Private Function RibbonButton() As ToolStripItem
        Return EditorButtons().OfType(Of ToolStripButton)().Single()
    End Function

    Private Function EditBox() As frmEditBox
        Return Application.OpenForms.OfType(Of frmEditBox)().SingleOrDefault()
    End Function

    ''' <summary>Runs the action, closing each message box that it shows; returns their captions.</summary>
    Private Shared Function Answered(ByVal action As Action) As String
        Dim captions = ""
        Using timer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler timer.Tick, Sub()
                                       For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(form) form.Modal).ToList()
                                           captions &= box.Text & ";"
                                           box.Close()
                                       Next
                                   End Sub
            action()
        End Using
        Return captions
    End Function

    Private Sub AssertOpensTheEditBox(ByVal button As ToolStripItem)
        Assert.Equal("", Answered(AddressOf button.PerformClick))
        Assert.True(EditBox().Visible)
        Assert.True(Helper.ApplicationOpen)
    End Sub

    Private Sub AssertOutput(ByVal present As Boolean)
        Assert.Equal(present, File.Exists(Helper.DocFilePath))
        Assert.Equal(present, File.Exists(draftPath))
    End Sub

    <Fact>
    Public Sub LoadingPutsOneEditorButtonOnTheMenuBarAndOneOnTheRibbon()
        Assert.Equal("Editor", word.CommandBars.FindControl(, , "EditBoxUsageButton").Caption)
        Assert.Single(EditorButtons().OfType(Of ToolStripMenuItem)())
        Assert.True(RibbonButton().Enabled)
    End Sub

    <Fact>
    Public Sub MenuBarButtonOpensTheEditBox()
        AssertOpensTheEditBox(MenuButton())
    End Sub

    <Fact>
    Public Sub RibbonButtonOpensTheEditBox()
        AssertOpensTheEditBox(RibbonButton())
    End Sub

    <Fact>
    Public Sub EditBoxStepsThroughTheOutputAndEditsTheDocument()
        Assert.Equal("", Answered(AddressOf MenuButton().PerformClick))
        Dim box = EditBox()
        Assert.Equal("in order to", box.lblUsage.Text)
        Assert.Equal("Wordy.", box.lblComment.Text)

        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box.lnkPassage, {New LinkLabelLinkClickedEventArgs(box.lnkPassage.Links(0))})
        Assert.Equal("The committee met in order to discuss the budget.", word.ActiveWindow.Controls.OfType(Of TextBox)().Single().SelectedText)

        box.txtEdit.Text = "The committee met to discuss the budget."
        Assert.Equal("", Answered(AddressOf box.btnReplace.PerformClick))
        Assert.Equal("The committee met to discuss the budget. The plan is very unique.", word.ActiveDocument.Content.Text)
        Assert.Equal(1, Helper.Counter)

        box.btnNext.PerformClick()
        Assert.Equal("No degree.", box.lblComment.Text)
        box.btnPrevious.PerformClick()
        Assert.Equal("The committee met to discuss the budget.", box.lnkPassage.Text)
        box.btnNext.PerformClick()
        Assert.Equal("EDITOR Information;", Answered(AddressOf box.btnNext.PerformClick))
        Assert.True(Helper.EndOfFile)

        box.Close()
        Assert.False(Helper.ApplicationOpen)
    End Sub

    <Fact>
    Public Sub ClosingTheDocumentAfterTheEndRemovesTheOutput()
        Helper.EndOfFile = True
        word.Quit()
        AssertOutput(False)
        Assert.False(Helper.EndOfFile)
    End Sub

    <Fact>
    Public Sub ShuttingDownAfterEditsRemovesTheOutput()
        Helper.Counter = 1
        word.Quit()
        AssertOutput(False)
    End Sub

    <Fact>
    Public Sub EveryStepIsLogged()
        Assert.Equal("", Answered(AddressOf MenuButton().PerformClick))
        Dim log = File.ReadAllText(Path.GetTempPath() & "EditBox_Log.txt")
        Assert.Matches("(?m)^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d  OnConnection started\.", log)
        Assert.Contains("editorButton_Click Started", log)
        Assert.Contains("Reading analysis output.", log)
    End Sub

    <Fact>
    Public Sub EditorButtonIsAddedOnceHoweverOftenTheAddInConnects()
        Dim custom As Array = New Object() {}
        CType(New Connect(), Extensibility.IDTExtensibility2).OnConnection(word, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        Assert.Single(EditorButtons().OfType(Of ToolStripMenuItem)())
    End Sub

    <Fact>
    Public Sub EditorButtonsSayWhyTheEditBoxDoesNotOpen()
        For Each button In {MenuButton(), RibbonButton()}
            File.WriteAllText(Helper.DocFilePath, "")
            word.Open(Nothing)
            Assert.Equal("EDITOR Information;", Answered(AddressOf button.PerformClick))
            Assert.True(File.Exists(Helper.DocFilePath))

            word.Open(documentPath)
            Helper.ApplicationOpen = True
            Assert.Equal("Analysis Output;", Answered(AddressOf button.PerformClick))
            Helper.ApplicationOpen = False

            File.Delete(draftPath)
            Assert.Equal("EDITOR Information;", Answered(AddressOf button.PerformClick))
            Assert.False(File.Exists(Helper.DocFilePath))
            Assert.Null(EditBox())
        Next
    End Sub

    <Fact>
    Public Sub ReplaceSaysSoWhenThePassageIsNoLongerInTheDocument()
        Assert.Equal("", Answered(AddressOf MenuButton().PerformClick))
        word.ActiveDocument.Content.Text = "Rewritten."
        Assert.Equal("EDITOR Information;", Answered(AddressOf EditBox().btnReplace.PerformClick))
        Assert.Equal("Rewritten.", word.ActiveDocument.Content.Text)
        Assert.Equal(0, Helper.Counter)
    End Sub

    <Fact>
    Public Sub ShuttingDownWithoutEditsOrAFinishedSessionKeepsTheOutput()
        word.Quit()
        AssertOutput(True)
    End Sub

End Class
