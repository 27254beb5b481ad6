''' <summary>
''' Drives Form1 through its own controls, as a person does with no arguments. One class, since
''' the form's engine state is Shared. Only good input is used: on an error a message box waits.
''' </summary>
Public Class WindowTests
    Inherits TempFolderTest

    Private ReadOnly form As New PSConfigUtil.Form1

    Public Sub New()
        ' The form is shown before any test reads or sets its controls.
        form.Show()
    End Sub

    Private Function Field(ByVal name As String) As Control
        ' Looks only at the form's direct child controls; an unknown name returns Nothing, and any
        ' use of the result then fails.
        Return form.Controls(name)
    End Function

    Private Sub Click(ByVal name As String)
        ' PerformClick raises the button's Click as a user's click would.
        CType(Field(name), Button).PerformClick()
    End Sub

    Private Function Lines() As ListBox.ObjectCollection
        ' ListBox1 holds the lines the run reports, such as Added: and Removed: entries.
        Return CType(Field("ListBox1"), ListBox).Items
    End Function

    Public Overrides Sub Dispose()
        ' The form is closed before the base class deletes the folder.
        form.Close()
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub MergeFillsTheListAndTheTarget()
        Field("txtSourceFile").Text = Write("source.config", SourceXml)
        Field("txtTargetFile").Text = Write("target.config", TargetXml)
        Click("btnMerge")
        Assert.Contains(Lines().Cast(Of String), Function(l) l.StartsWith("Added:"))
        Assert.Contains(Lines().Cast(Of String), Function(l) l.StartsWith("Removed:"))
        ' With no output file given, the merge writes into the target file itself.
        Assert.Equal("new", Value(Load("target.config"), "A"))
    End Sub

    <Fact>
    Public Sub PatchFromInstructionFile()
        ' An instruction file plus a target, with no source, patches the target.
        Field("txtXMLFile").Text = Write("patch.xml", PatchXml)
        Field("txtTargetFile").Text = Write("target.config", TargetXml)
        Click("btnMerge")
        Dim doc As XmlDocument = Load("target.config")
        Assert.Equal("4", Value(doc, "D"))
        Assert.Null(Value(doc, "B"))
    End Sub

    <Fact>
    Public Sub RestoreFileAndLogBesideTheTarget()
        Field("txtSourceFile").Text = Write("source.config", SourceXml)
        Field("txtTargetFile").Text = Write("target.config", TargetXml)
        ' The restore path names a file that does not exist yet; the merge writes it.
        Field("txtRestoreFile").Text = Path.Combine(Folder, "restore.xml")
        CType(Field("chkLogFile"), CheckBox).Checked = True
        Click("btnMerge")
        Assert.Equal("operation", Load("restore.xml").DocumentElement.Name)
        ' With the box checked and no log path, the log lands beside the target.
        Assert.Single(Directory.GetFiles(Folder, "PSConfigUtil_*.log"))
    End Sub

    <Fact>
    Public Sub FieldRules()
        Field("txtTargetFile").Text = "target.config"
        ' A target alone leaves Merge disabled; adding a source enables it and disables browsing
        ' for an instruction file.
        Assert.False(Field("btnMerge").Enabled)
        Field("txtSourceFile").Text = "source.config"
        Assert.True(Field("btnMerge").Enabled)
        Assert.False(Field("btnBrowseXML").Enabled)

        Click("btnClearEntries")
        Field("txtXMLFile").Text = "patch.xml"
        ' Once an instruction file is named, source browsing and saving a restore file are
        ' disabled.
        Assert.False(Field("btnSourceBrowse").Enabled)
        Assert.False(Field("btnSaveRestoreFile").Enabled)
        Assert.True(Field("btnBrowseXML").Enabled)

        CType(Field("chkLogFile"), CheckBox).Checked = True
        ' Checking the log box enables the log path field and its save button.
        Assert.True(Field("txtLogFile").Enabled)
        Assert.True(Field("btnSaveLogFile").Enabled)
        Field("txtLogFile").Text = "run.log"
        Field("txtOutputFile").Text = "output.config"

        Click("btnClearEntries")
        ' Clearing empties all six path fields, unchecks the log box and re-enables source
        ' browsing.
        For Each name As String In {"txtSourceFile", "txtXMLFile", "txtTargetFile", "txtOutputFile", "txtRestoreFile", "txtLogFile"}
            Assert.Equal("", Field(name).Text)
        Next
        Assert.False(CType(Field("chkLogFile"), CheckBox).Checked)
        Assert.True(Field("btnSourceBrowse").Enabled)

        Lines().Add("Added: x")
        ' Clearing the list removes every line, including ones added directly.
        Click("btnClearListBox")
        Assert.Empty(Lines())
    End Sub
End Class
