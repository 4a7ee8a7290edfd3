''' <summary>
''' The edit box: steps through Editor's analysis output, one flagged usage at a time, and edits in
''' Word's document the passage in which it stands.
''' </summary>
Public Class frmEditBox
    Inherits Form

    Friend WithEvents lblUsage As New Label With {.Dock = DockStyle.Top, .Height = 24, .Font = New Font(DefaultFont, FontStyle.Bold)}
    Friend WithEvents lblComment As New Label With {.Dock = DockStyle.Top, .Height = 48}
    Friend WithEvents lnkPassage As New LinkLabel With {.Dock = DockStyle.Top, .Height = 64}
    Friend WithEvents txtEdit As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Friend WithEvents btnPrevious As New Button With {.Text = "Previous"}
    Friend WithEvents btnNext As New Button With {.Text = "Next"}
    Friend WithEvents btnReplace As New Button With {.Text = "Replace"}

    ''' <summary>Every entry of the output, kept so the writer can go back.</summary>
    Private comments As New List(Of cls_PreviousComment)
    Private current As Integer = 0

    Public Sub New()
        Text = "Editor - Edit Box"
        Size = New Size(480, 360)
        TopMost = True
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36}
        buttons.Controls.AddRange({btnPrevious, btnNext, btnReplace})
        Controls.AddRange({txtEdit, lnkPassage, lblComment, lblUsage, buttons})
    End Sub

    ''' <summary>
    ''' Pairs each line of the usage output (usage, a tab, the comment) with the same line of the
    ''' draft output (the passage), and shows the first entry.
    ''' </summary>
    Private Sub frmEditBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Helper.WriteLog("Reading analysis output.")
        Dim usages = File.ReadAllLines(Helper.DocFilePath)
        Dim drafts = File.ReadAllLines(Path.GetTempPath() & "DRAFT Output.txt")
        For i = 0 To Math.Min(usages.Length, drafts.Length) - 1
            Dim parts = usages(i).Split(ControlChars.Tab)
            comments.Add(New cls_PreviousComment With {.usage = parts(0), .usageComment = If(parts.Length > 1, parts(1), ""), .LinkLabelsText = drafts(i)})
        Next
        If comments.Count > 0 Then ShowEntry()
    End Sub

    Private Sub ShowEntry()
        lblUsage.Text = comments(current).usage
        lblComment.Text = comments(current).usageComment
        lnkPassage.Text = comments(current).LinkLabelsText
        txtEdit.Text = comments(current).LinkLabelsText
        btnPrevious.Enabled = current > 0
    End Sub

    ''' <summary>The current entry's passage in Word's document, or Nothing when it is no longer there.</summary>
    Private Function FindPassage() As Word.Range
        Dim found As Word.Range = Helper.wordApp.ActiveDocument.Content
        If found.Find.Execute(comments(current).LinkLabelsText) Then Return found
        Return Nothing
    End Function

    Private Sub lnkPassage_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkPassage.LinkClicked
        Dim found = FindPassage()
        If found IsNot Nothing Then found.Select()
    End Sub

    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReplace.Click
        Dim found = FindPassage()
        If found Is Nothing Then
            MessageBox.Show("This passage is no longer in the document.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            found.Text = txtEdit.Text
            found.Select()
            Helper.Counter = Helper.Counter + 1
            Helper.WriteLog("Passage replaced.")
            comments(current).LinkLabelsText = txtEdit.Text
            lnkPassage.Text = txtEdit.Text
        End If
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevious.Click
        current = current - 1
        ShowEntry()
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        If current + 1 < comments.Count Then
            current = current + 1
            ShowEntry()
        Else
            Helper.EndOfFile = True
            Helper.WriteLog("End of analysis output reached.")
            MessageBox.Show("You have reached the end of the analysis output.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub frmEditBox_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Helper.ApplicationOpen = False
    End Sub

End Class
