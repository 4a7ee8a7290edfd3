' Word add-in that offers an "Editor" command from two entry points: a temporary menu bar button
' and a ribbon button whose markup comes from a resource. Both handlers open frmEditBox, owned by
' Word's main window, but only when Helper.DocFilePath and "DRAFT Output.txt" in the temp folder
' both exist. Otherwise they show instructions and delete whichever of the two files is present.
' State shared with Helper is read and written here: ApplicationOpen allows only one edit session
' at a time, and EndOfFile and Counter decide whether document close or shutdown calls
' Helper.DeleteOutputFile.
Imports System
Imports Extensibility
Imports System.IO

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports Microsoft.Win32

Imports System.Windows.Forms

Imports Microsoft.VisualBasic

<GuidAttribute("0D1C5AD5-B4C1-498A-A4AE-FFFF3C6B7D3E"), ProgId("EditBox.Connect")> _
Partial Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    Private ribbon As Microsoft.Office.Core.IRibbonUI


    ''' <summary>
    ''' Tag written onto the menu button by AddButton; DocOpen and RemoveButton both find the button
    ''' by this value alone, so all three must agree on it.
    ''' </summary>
    Private buttonTag As String = "EditBoxUsageButton"

    Private IsInit As Boolean = False
    
    ''' <summary>
    ''' Word application read for CommandBars and ActiveDocument; it must be set before any handler
    ''' runs, and OnBeginShutdown reads it outside its Try.
    ''' </summary>
    Public applicationObject As Microsoft.Office.Interop.Word.Application
    Private addInInstance As Object
    ''' <summary>
    ''' Because the field is WithEvents, every assignment to it (in AddButton or DocOpen) moves the
    ''' Click wiring to the newly assigned control.
    ''' </summary>
    Private WithEvents editorButton As Microsoft.Office.Core.CommandBarButton
    
    ''' <summary>
    ''' Required by IDTExtensibility2; this member and OnStartupComplete have no work to do.
    ''' </summary>
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

        Helper.WriteLog("OnBeginShutdown strated.")

        Dim commandBars As Microsoft.Office.Core.CommandBars = applicationObject.CommandBars

        Try
            ' When EndOfFile is set, Counter is forced to 1 and the output is deleted
            ' unconditionally; otherwise deletion depends on Counter, so EndOfFile False with
            ' Counter 0 deletes nothing.
            If Helper.EndOfFile = True Then
                Helper.Counter = 1
                Helper.DeleteOutputFile()
                Exit Sub
            End If
            If Helper.Counter > 0 Then
                Helper.DeleteOutputFile()
            End If

        Catch ex As Exception
            Helper.WriteLog("Active menu bar is not exist:    " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Re-attaches editorButton to the tagged menu control when a Word document opens, so clicks on
    ''' that existing control reach editorButton_Click.
    ''' </summary>
    Private Sub DocOpen(ByVal doc As Word.Document)
        Try
            ' Substring test, so any name containing ".doc" anywhere passes, including every
            ' ".docx" name.
            If doc.Name.ToLower().Contains(".doc") = True Or doc.Name.ToLower().Contains(".docx") = True Then
                Dim commandBars As Microsoft.Office.Core.CommandBars = applicationObject.CommandBars
                ' With only the Tag argument given, FindControl returns the first control carrying
                ' that tag, or Nothing when none exists.
                editorButton = commandBars.FindControl(, , buttonTag)
                If editorButton Is Nothing Then

                End If
            End If
        Catch ex As Exception
            Helper.WriteLog("Error:" & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub editorButton_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles editorButton.Click
        Try

            ' An unsaved document has a FullName with no folder, such as "Document1", so it fails
            ' the backslash test below and the user is told to open the analyzed document.
            Dim strfilepath = applicationObject.ActiveDocument.FullName()


            If strfilepath.Contains("\") = True Then
                ' Allows only one edit session across all open documents; the flag is set to True
                ' further down, just before the form is created.
                If Helper.ApplicationOpen = True Then
                    System.Windows.Forms.MessageBox.Show("The editing application is already running in " & _
                                                         "another document." & vbCrLf & _
                                                         "If you wish to edit this one, you must first " & _
                                                         "exit the other document and run Editor on this " & _
                                                         "document to create the necessary new editing information.", _
                                                         "Analysis Output", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else
                    Helper.WriteLog("editorButton_Click Started")
                    Helper.WriteLog("before check for usage output")
                    Helper.WriteLog("file is: " & Helper.DocFilePath)

                    ' Both output files must exist. Path.GetTempPath ends in a backslash, so
                    ' appending the file name yields a full path. If only one file exists, the
                    ' Else branch deletes it so the next analysis starts from a clean state.
                    If File.Exists(Helper.DocFilePath) = True And File.Exists(Path.GetTempPath() & "DRAFT Output.txt") = True Then
                        Helper.WriteLog("found the file")

                        ' Set before the form is shown, so every later click is refused by the
                        ' check above while the flag stays True.
                        Helper.ApplicationOpen = True
                        Helper.WriteLog("Initialize Edit form")
                        Dim objfrmEditBox As New frmEditBox


                        Dim HandWord As IntPtr
                        Dim classname As String = "OpusApp"
                        Dim windowname As String

                        ' FindWindow matches the class and the whole title exactly, so a caption
                        ' "Report.docx" makes it look for "Report.docx - Microsoft Word".
                        windowname = Helper.wordApp.ActiveWindow.Caption & " - Microsoft Word"
                        HandWord = FindWindow(classname, windowname)

                        Dim nw = System.Windows.Forms.NativeWindow.FromHandle(HandWord)

                        Helper.WriteLog("showing form now...")
                        ' Passing Word's window as owner keeps the edit form above Word rather
                        ' than as a separate top-level window.
                        objfrmEditBox.Show(nw)

                    Else
                        System.Windows.Forms.MessageBox.Show("You have not yet run Editor to create the two output " _
                                                             & vbCrLf & "files needed  by this editing function." & vbCrLf & vbCrLf & _
                                                             "Please close Word, return to Editor, run both DRAFT " & vbCrLf & _
                                                             "and USAGE, and return to your document in Word " & vbCrLf & _
                                                             "for editing.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Each delete has its own Try, so a failure on the draft file still lets
                        ' the usage file be deleted; failures are only logged.
                        Try
                            If File.Exists(Path.GetTempPath() & "DRAFT Output.txt") = True Then
                                File.Delete(Path.GetTempPath() & "DRAFT Output.txt")
                            End If
                        Catch ex As Exception
                            Helper.WriteLog("Error occured while deleting draft output files " & ex.Message)
                        End Try

                        Try

                            If File.Exists(Helper.DocFilePath) Then
                                File.Delete(Helper.DocFilePath)
                            End If
                        Catch ex As Exception
                            Helper.WriteLog("Error occured while deleting Usage output files " & ex.Message)
                        End Try
                    End If
                End If
            Else
                System.Windows.Forms.MessageBox.Show("Open the document that Editor has analyzed.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            Helper.WriteLog("Error:" & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub
    
    ''' <summary>
    ''' Creates the menu button on the active menu bar. Any earlier tagged buttons are removed
    ''' first, so repeated calls do not leave duplicates.
    ''' </summary>
    Private Sub AddButton()

        Try
            Helper.WriteLog("Adding buttons")

            Dim commandBars As Microsoft.Office.Core.CommandBars = applicationObject.CommandBars
            ' A failure while removing is only logged, and the new button is still added.
            Try
                Helper.WriteLog("Remove Menu bar control.")
                RemoveButton()
            Catch ex As Exception
                Helper.WriteLog("Active menu bar is not exist:    " & ex.Message)
            End Try
                Helper.WriteLog("Create Menu bar and sub control")
                ' The last argument makes the control temporary, so it is not kept with the menu
                ' bar after Word closes. Assigning it to the WithEvents field wires its Click to
                ' editorButton_Click.
                editorButton = commandBars.ActiveMenuBar.Controls.Add(MsoControlType.msoControlButton, System.Type.Missing, System.Type.Missing, System.Type.Missing, True)
                editorButton.Visible = True
                editorButton.TooltipText = "Edit Text Using Editor Analysis Output."
                editorButton.Caption = "Editor"

                ' The tag lets DocOpen and RemoveButton locate this control later.
                editorButton.Tag = buttonTag
                editorButton.DescriptionText = "Edit"
                ' Shows the caption text only, with no icon.
                editorButton.Style = MsoButtonStyle.msoButtonCaption
            
            Helper.WriteLog("Add handler")

            Helper.WriteLog("OnStartupComplete Completed.")
        Catch ex As Exception
            Helper.WriteLog("Error:" & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub
    ''' <summary>
    ''' Deletes tagged buttons one at a time. Each pass searches the active menu bar, including
    ''' submenus and visible controls only, for the tag, then hides and permanently deletes the
    ''' match. The loop stops as soon as a search finds nothing, so two tagged buttons take two
    ''' deletions and end on the third search.
    ''' </summary>
    Private Sub RemoveButton()

        Try

            Dim controlCount As Integer = applicationObject.CommandBars.ActiveMenuBar.Controls.Count
            Dim barItem As CommandBarButton
            Dim i As Integer
            For i = 1 To controlCount
                barItem = applicationObject.CommandBars.ActiveMenuBar.FindControl(MsoControlType.msoControlButton, _
                                             System.Type.Missing, buttonTag, True, True)

                If barItem Is Nothing Then Exit For
                barItem.Enabled = False
                barItem.Visible = False
                barItem.Delete(False)
                barItem = Nothing
                GC.Collect()
                controlCount = controlCount - 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Handles document close like OnBeginShutdown when EndOfFile is set, and then clears EndOfFile
    ''' so a later close or shutdown does not delete again.
    ''' </summary>
    Private Sub DocumentClose(ByVal doc As Word.Document, ByRef cancel As Boolean)
        Try
            If doc.Name.ToLower().Contains(".doc") = True Or doc.Name.ToLower().Contains(".docx") = True Then
                If Helper.EndOfFile = True Then
                    Helper.Counter = 1
                    Helper.DeleteOutputFile()
                    Helper.EndOfFile = False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ribbon callback that keeps the control enabled in every state.
    ''' </summary>
    Public Function GetEnabled(ByVal control As IRibbonControl) As Boolean
        Return True
    End Function

    Public Sub btnTestClick(ByVal control As IRibbonControl)
    End Sub
    ''' <summary>
    ''' Ribbon counterpart of editorButton_Click, with the same checks, messages and cleanup. Changes to
    ''' one should be mirrored in the other.
    ''' </summary>
    Public Sub btnEditorClick(ByVal control As IRibbonControl)
        Try

            Dim strfilepath = applicationObject.ActiveDocument.FullName()


            If strfilepath.Contains("\") = True Then
                If Helper.ApplicationOpen = True Then
                    System.Windows.Forms.MessageBox.Show("The editing application is already running in " & _
                                                         "another document." & vbCrLf & _
                                                         "If you wish to edit this one, you must first " & _
                                                         "exit the other document and run Editor on this " & _
                                                         "document to create the necessary new editing information.", _
                                                         "Analysis Output", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else
                    Helper.WriteLog("editorButton_Click Started")
                    Helper.WriteLog("before check for usage output")
                    Helper.WriteLog("file is: " & Helper.DocFilePath)

                    If File.Exists(Helper.DocFilePath) = True And File.Exists(Path.GetTempPath() & "DRAFT Output.txt") = True Then
                        Helper.WriteLog("found the file")

                        ' Same single-session guard as in the menu handler; it stays True after
                        ' this point.
                        Helper.ApplicationOpen = True

                        Helper.WriteLog("Initialize Edit form")
                        Dim objfrmEditBox As New frmEditBox
                        Dim HandWord As IntPtr
                        Dim classname As String = "OpusApp"
                        Dim windowname As String

                        windowname = Helper.wordApp.ActiveWindow.Caption & " - Microsoft Word"
                        HandWord = FindWindow(classname, windowname)

                        Dim nw = System.Windows.Forms.NativeWindow.FromHandle(HandWord)

                        Helper.WriteLog("showing form now...")
                        objfrmEditBox.Show(nw)

                    Else
                        System.Windows.Forms.MessageBox.Show("You have not yet run Editor to create the two output " _
                                                             & vbCrLf & "files needed  by this editing function." & vbCrLf & vbCrLf & _
                                                             "Please close Word, return to Editor, run both DRAFT " & vbCrLf & _
                                                             "and USAGE, and return to your document in Word " & vbCrLf & _
                                                             "for editing.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Try
                            If File.Exists(Path.GetTempPath() & "DRAFT Output.txt") = True Then
                                File.Delete(Path.GetTempPath() & "DRAFT Output.txt")
                            End If
                        Catch ex As Exception
                            Helper.WriteLog("Error occured while deleting draft output files " & ex.Message)
                        End Try

                        Try

                            If File.Exists(Helper.DocFilePath) Then
                                File.Delete(Helper.DocFilePath)
                            End If

                        Catch ex As Exception
                            Helper.WriteLog("Error occured while deleting Usage output files " & ex.Message)
                        End Try
                    End If
                End If

            Else

                System.Windows.Forms.MessageBox.Show("Open the document that Editor has analyzed.", "EDITOR Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Catch ex As Exception
            Helper.WriteLog("Error:" & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Office calls this for the ribbon markup; RibbonID is ignored, so every ribbon type receives
    ''' the same XML string from the resources.
    ''' </summary>
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        Return My.Resources.Ribbon
    End Function

    ''' <summary>
    ''' ANSI FindWindow: returns the top-level window whose class and title both match exactly, or
    ''' IntPtr.Zero when none does.
    ''' </summary>
    Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

End Class
