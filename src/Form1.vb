' Merges one XML configuration document into another, or applies an instruction document whose
' operation root holds add and remove blocks, and can record each change as a restore document in
' that same operation format. Command-line switches or the form's fields lead to MergeFiles or
' PatchFile, which load the target into the shared targetDoc. NavigateWithDom then walks the
' incoming tree, and for each node ProcessNode uses the existence checks to leave it, insert it,
' or delete and reinsert it. InsertNode and DeleteNode report every change to a shared list, the
' optional log and, when enabled, BuildRestoreFile. All state lives in Shared fields, so targetDoc
' must be loaded before NavigateWithDom or RemoveNodes run, and the form resets the fields on each
' click.
Imports System.Xml
Public Class Form1
    'Global variable declaration
    Private Shared sourceDoc As XmlDocument
    ''' <summary>
    ''' The document that every helper reads and edits. NavigateWithDom, GetXPath and GetXPaths use
    ''' this field directly instead of a parameter, so it must already hold the loaded target when
    ''' they run.
    ''' </summary>
    Private Shared targetDoc As XmlDocument
    ''' <summary>
    ''' Starts as an empty operation element and gains one Add or Remove child per recorded change.
    ''' It is saved only when createRestoreFile is True.
    ''' </summary>
    Private Shared restoreDoc As XmlDocument
    Private Shared xmlDoc As XmlDocument
    ''' <summary>
    ''' When True, the failure paths that test it show no message box. It is set by the /silent
    ''' switch and never cleared in this class.
    ''' </summary>
    Private Shared silent As Boolean = False
    ''' <summary>
    ''' Set by the argument loop or by the form before CreateLogFileName runs, because that function
    ''' derives the default log location from it.
    ''' </summary>
    Private Shared targetFileLoc As String = ""
    ''' <summary>
    ''' WriteToLog appends to this path. Callers check createLog before writing, so the path has to
    ''' be usable whenever createLog is True.
    ''' </summary>
    Private Shared logfileLoc As String = ""
    Private Shared createLog As Boolean = False
    ''' <summary>
    ''' Shared methods cannot reach the form's instance ListBox1, so InsertNode and DeleteNode queue
    ''' their "Added:" and "Removed:" lines here, and btnMerge_Click copies them across after the
    ''' run.
    ''' </summary>
    Private Shared myListBox As New ListBox
    ''' <summary>
    ''' Gates the BuildRestoreFile calls in DeleteNode and InsertNode, and the final save of
    ''' restoreDoc in MergeFiles and PatchFile.
    ''' </summary>
    Private Shared createRestoreFile As Boolean = False
    ''' <summary>
    ''' Holds the namespace manager left by the outermost NavigateWithDom pass. MergeFiles passes it
    ''' to OrderSections so that pass can query a namespaced target.
    ''' </summary>
    Private Shared m_XmlNameSpace As XmlNamespaceManager = Nothing
    Private Const SUCCESS = 0
    ''' <summary>
    ''' FAIL is written to Environment.ExitCode on the failure paths. A successful run leaves the
    ''' process exit code at its default.
    ''' </summary>
    Private Const FAIL = 1

    'System generated code for Windows form.
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Functions and Subroutines"


    Private Shared Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    ''' <summary>
    ''' Reads the switches, then checks in a fixed order that the named input files exist and that
    ''' the output, restore and log folders exist. It runs MergeFiles when a source file is given
    ''' and PatchFile otherwise. Each failed check shows a message unless silent, logs it when
    ''' logging is on, sets ExitCode to FAIL and returns False. "/?" prints help and also returns
    ''' False.
    ''' </summary>
    Public Shared Function ProcessCommandLine(ByVal args() As String) As Boolean
        ' i records the last check reached and is reported as "Code index" when an exception is
        ' caught.
        Dim i As Integer = 0
        Dim argStr As String = "args: "
        Try
            Dim xmlFileName As String = ""
            Dim sourceFileName As String = ""
            Dim outputFile As String = ""
            Dim restoreFile As String = ""
            ' When a switch appears twice, the later argument's value wins, because each match
            ' simply overwrites the variable. Each argument except "/?" is also echoed into argStr
            ' for the error report.
            For Each arg As String In args
                If arg = "/?" Then
                    DisplayHelp(False)
                    Return False
                Else
                    argStr &= arg & " "
                End If

                ' Switches match at the start of the upper-cased argument, and the value is read from
                ' just after the "=". Mid is 1-based, so "/xml=" (5 characters) starts the value
                ' at 6 and "/targetfile=" (12) at 13. "/tf=C:\a.config" yields "C:\a.config".
                If InStr(arg.ToUpper, "/XML") = 1 Then
                    xmlFileName = Mid(arg, 6)
                End If

                If InStr(arg.ToUpper, "/TARGETFILE") = 1 Then
                    targetFileLoc = Mid(arg, 13)
                End If

                If InStr(arg.ToUpper, "/TF") = 1 Then
                    targetFileLoc = Mid(arg, 5)
                End If

                If InStr(arg.ToUpper, "/SOURCEFILE") = 1 Then
                    sourceFileName = Mid(arg, 13)
                End If
                If InStr(arg.ToUpper, "/SF") = 1 Then
                    sourceFileName = Mid(arg, 5)
                End If

                If InStr(arg.ToUpper, "/OUTPUTFILE") = 1 Then
                    outputFile = Mid(arg, 13)
                End If

                If InStr(arg.ToUpper, "/OF") = 1 Then
                    outputFile = Mid(arg, 5)
                End If

                If InStr(arg.ToUpper, "/RESTOREFILE") = 1 Then
                    restoreFile = Mid(arg, 14)
                End If
                If InStr(arg.ToUpper, "/RF") = 1 Then
                    restoreFile = Mid(arg, 5)
                End If

                ' "/LOGFILE" also starts with "/L", so the ElseIf keeps the long form from being
                ' read again as the short one. Without it, "/logfile=x" would take the text from
                ' position 4 ("gfile=x") as the path. Either form turns logging on; an empty value
                ' falls back to the default name below.
                If InStr(arg.ToUpper, "/LOGFILE") = 1 Then
                    logfileLoc = Mid(arg, 10)
                    createLog = True
                ElseIf InStr(arg.ToUpper, "/L") = 1 Then
                    logfileLoc = Mid(arg, 4)
                    createLog = True
                End If
                ' /silent takes no value; only the prefix is tested.
                If InStr(arg.ToUpper, "/SILENT") = 1 Then
                    silent = True
                End If
            Next
            i = 1

            ' The loop has already set targetFileLoc, so CreateLogFileName can place the default
            ' log beside the target file. If it returns an empty string, FileInfo throws and the
            ' Catch below reports the error.
            If createLog Then
                If logfileLoc.Length = 0 Then logfileLoc = CreateLogFileName()
                Dim logfileFI As New IO.FileInfo(logfileLoc)
                Dim logfileDir As New IO.DirectoryInfo(logfileFI.Directory.FullName)
                ' This folder check runs before any WriteToLog call, so later log writes have an
                ' existing folder. This one failure can only be shown, not logged.
                If Not logfileDir.Exists Then
                    If Not silent Then MsgBox("PSConfigPatch failed: Directory " & logfileFI.Directory.FullName & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
            End If
            i = 2
            ' At least one input mode is required. When both are given, the source-file merge wins
            ' at the final step.
            If xmlFileName.Length = 0 AndAlso sourceFileName.Length = 0 Then
                If Not silent Then MsgBox("PSConfigPatch failed: /xml=your.xml or /sourcefile=c:/directory/file1.config is required.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                If createLog Then WriteToLog("PSConfigPatch failed: /xml=your.xml or /sourcefile=c:/directory/file1.config is required.")
                System.Environment.ExitCode = FAIL
                Return False
            End If
            i = 3

            If xmlFileName.Length > 0 Then
                ' Dir returns the matched file name. Both the Nothing test and the empty-length
                ' test treat a name with no match as missing.
                If Dir(xmlFileName) Is Nothing Then
                    If Not silent Then MsgBox("PSConfigPatch failed: your.xml must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: your.xml must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
                i = 4
                If Dir(xmlFileName).Length = 0 Then
                    If Not silent Then MsgBox("PSConfigPatch failed: your.xml must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: your.xml must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
            End If
            i = 5
            ' The target is required in both modes, since both read and rewrite it.
            If targetFileLoc.Length = 0 Then
                If Not silent Then MsgBox("PSConfigPatch failed: /targetfile=your.config is required.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                If createLog Then WriteToLog("PSConfigPatch failed: /targetfile=your.config is required.")
                System.Environment.ExitCode = FAIL
                Return False
            End If
            i = 6
            If Dir(targetFileLoc) Is Nothing Then
                If Not silent Then MsgBox("PSConfigPatch failed: " & targetFileLoc & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                If createLog Then WriteToLog("PSConfigPatch failed: " & targetFileLoc & " must exist.")
                System.Environment.ExitCode = FAIL
                Return False
            End If
            i = 7
            If Dir(targetFileLoc).Length = 0 Then
                If Not silent Then MsgBox("PSConfigPatch failed: " & targetFileLoc & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                If createLog Then WriteToLog("PSConfigPatch failed: " & targetFileLoc & " must exist.")
                System.Environment.ExitCode = FAIL
                Return False
            End If
            i = 8
            If sourceFileName.Length = 0 AndAlso xmlFileName.Length = 0 Then
                If Not silent Then MsgBox("PSConfigPatch failed: /sourcefile=your.config or /xml=your.xml is required.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                If createLog Then WriteToLog("PSConfigPatch failed: /sourcefile=your.config or /xml=your.xml is required.")
                System.Environment.ExitCode = FAIL
                Return False
            End If
            i = 9
            If sourceFileName.Length > 0 Then
                If Dir(sourceFileName) Is Nothing Then
                    If Not silent Then MsgBox("PSConfigPatch failed: " & sourceFileName & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: " & sourceFileName & " must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
                i = 10
                If Dir(sourceFileName).Length = 0 Then
                    If Not silent Then MsgBox("PSConfigPatch failed: " & sourceFileName & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: " & sourceFileName & " must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
            End If
            i = 11
            ' The output file itself need not exist, only its folder; saving creates or overwrites
            ' the file.
            If outputFile.Length > 0 Then
                Dim fi As New IO.FileInfo(outputFile)
                If Not IO.Directory.Exists(fi.DirectoryName) Then
                    If Not silent Then MsgBox("PSConfigPatch failed: Directory " & fi.DirectoryName & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: Directory " & fi.DirectoryName & " must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
            End If
            i = 12
            ' The flag set here is what makes DeleteNode and InsertNode record undo entries.
            ' MergeFiles and PatchFile build restoreDoc itself.
            If restoreFile.Length > 0 Then
                Dim fi As New IO.FileInfo(restoreFile)
                If Not IO.Directory.Exists(fi.DirectoryName) Then
                    If Not silent Then MsgBox("PSConfigPatch failed: Directory " & fi.DirectoryName & " must exist.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PSConfigPatch failed: Directory " & fi.DirectoryName & " must exist.")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
                createRestoreFile = True
            End If
            i = 13
            ' A source file takes precedence, so an XML instruction file given alongside it is
            ' ignored.
            If sourceFileName.Length > 0 Then
                If Not MergeFiles(sourceFileName, targetFileLoc, outputFile, restoreFile) Then
                    If Not silent Then MsgBox("MergeFiles failure: ", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("MergeFiles failure: ")
                    System.Environment.ExitCode = FAIL
                    Return False
                End If
            Else
                If Not PatchFile(xmlFileName, targetFileLoc, outputFile, restoreFile) Then
                    If Not silent Then MsgBox("PatchFile failure: ", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    If createLog Then WriteToLog("PatchFile failure: ")
                    System.Environment.ExitCode = FAIL
                End If
            End If
        Catch ex As Exception
            ' The report combines the inner exception message, the last check index reached and
            ' the echoed arguments. It is also written as a warning to the Windows event log under
            ' a fixed source name.
            Dim msg As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                msg &= " " & ex.InnerException.Message
            End If
            msg &= vbCrLf & "Code index: " & i & vbCrLf & "Args: " & argStr
            If Not silent Then MsgBox("PSConfigUtil failed: Error verifying parameters: " & msg, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            If createLog Then WriteToLog("PSConfigUtil failed: Error verifying parameters: " & msg)
            Dim el As New System.Diagnostics.EventLog
            el.Source = "PSConfigUtil"
            el.WriteEntry(msg, EventLogEntryType.Warning)
            System.Environment.ExitCode = FAIL
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Shared fields keep their values from the previous click, so the documents, the restore flag
    ''' and the queued change list are cleared first. The log choice is read again from the form,
    ''' and a missing log folder turns logging off for this run instead of stopping it. A source
    ''' file is preferred over an instruction file. The Boolean results of MergeFiles and PatchFile
    ''' are not checked here; their failures surface through their own messages.
    ''' </summary>
    Private Sub btnMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMerge.Click
        Try
            'clear out old window entries if any
            ListBox1.Items.Clear()
            myListBox.Items.Clear()
            sourceDoc = Nothing
            targetDoc = Nothing
            restoreDoc = Nothing
            createRestoreFile = False
            Cursor.Current = Cursors.WaitCursor
            targetFileLoc = txtTargetFile.Text
            If chkLogFile.Checked Then
                createLog = True
                If txtLogFile.Text.Length > 0 Then
                    logfileLoc = txtLogFile.Text
                Else
                    logfileLoc = CreateLogFileName()
                End If
                Dim logfileFI As New IO.FileInfo(logfileLoc)
                If Not System.IO.Directory.Exists(logfileFI.DirectoryName) Then
                    If Not silent Then MsgBox("Error: LogFile Directory " & logfileFI.DirectoryName & " does not exist. No log will be created")
                    createLog = False
                End If
            Else
                createLog = False
            End If
            If txtSourceFile.Text.Length > 0 Then
                MergeFiles(txtSourceFile.Text, txtTargetFile.Text, txtOutputFile.Text, txtRestoreFile.Text)
            ElseIf txtXMLFile.Text.Length > 0 Then
                PatchFile(txtXMLFile.Text, txtTargetFile.Text, txtOutputFile.Text, txtRestoreFile.Text)
            End If
            ' Copies the lines queued by InsertNode and DeleteNode during this run into the
            ' visible list.
            If myListBox.Items.Count > 0 Then
                For i As Integer = 0 To myListBox.Items.Count - 1
                    ListBox1.Items.Add(myListBox.Items(i))
                Next
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error: " & ex.Message)
            If createLog Then
                WriteToLog("Error: " & ex.Message)
            End If
        Finally
            ' The Finally block puts the arrow cursor back even when the merge threw.
            Cursor.Current = Cursors.Arrow
        End Try
    End Sub
#Region "MergeFiles"
    ''' <summary>
    ''' Loads source and target with XmlResolver set to Nothing, so no external resources are
    ''' fetched while parsing. It then walks the source from document level, moves configSections to
    ''' the front and saves. Without an output file the target is overwritten; with one the target
    ''' is left alone, but nothing is written if the output folder is missing. It returns False on a
    ''' missing file, an ordering failure or an exception.
    ''' </summary>
    Public Shared Function MergeFiles(ByVal sourceFile As String, ByVal targetFile As String, Optional ByVal outputFile As String = "", Optional ByVal restoreFile As String = "") As Boolean
        Try
            ' The restore document is prepared only when its folder exists. Otherwise
            ' createRestoreFile keeps its earlier value and no undo entries are created for this
            ' run.
            If restoreFile.Length > 0 Then
                Dim restorefile_fi As New IO.FileInfo(restoreFile)
                If IO.Directory.Exists(restorefile_fi.DirectoryName) Then
                    createRestoreFile = True
                    restoreDoc = New XmlDocument
                    restoreDoc.LoadXml("<operation/>")
                End If
            End If
            If IO.File.Exists(sourceFile) Then
                sourceDoc = New XmlDocument
                sourceDoc.XmlResolver = Nothing
                sourceDoc.Load(sourceFile)
                If IO.File.Exists(targetFile) Then
                    targetDoc = New XmlDocument
                    targetDoc.XmlResolver = Nothing
                    targetDoc.Load(targetFile)
                    'log sources section
                    If createLog Then
                        WriteToLog("Merginging " & sourceFile & " into " & targetFile)
                        If outputFile.Length > 0 Then WriteToLog("Output file: " & outputFile)
                        If restoreFile.Length > 0 Then WriteToLog("Restore file: " & restoreFile)
                    End If
                    'loop through sections and merge
                    Dim children As XmlNodeList = sourceDoc.ChildNodes
                    ' NavigateWithDom edits the shared targetDoc, so the target must be loaded
                    ' first. Starting from the document's children with an empty path gives the
                    ' root element the path "/configuration" for a config file.
                    NavigateWithDom(children, "")
                Else
                    If Not silent Then MsgBox("Target file does not exist")
                    If createLog Then WriteToLog("Target file does not exist")
                    Return False
                End If
            Else
                If Not silent Then MsgBox("Source file does not exist")
                If createLog Then WriteToLog("Source file does not exist")
                Return False
            End If
            'set location for configuration sections
            If OrderSections(targetDoc, m_XmlNameSpace) = False Then Return False
            'create output file if there are any updates
            If outputFile.Length > 0 Then
                Dim fi As New IO.FileInfo(outputFile)
                If IO.Directory.Exists(fi.DirectoryName) Then
                    targetDoc.Save(outputFile)
                    CleanXML(outputFile)
                End If
            Else
                targetDoc.Save(targetFile)
                CleanXML(targetFile)
            End If
            If createRestoreFile = True Then
                restoreDoc.Save(restoreFile)
                CleanXML(restoreFile)
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("MergeFiles error: " & ex.Message)
            If createLog Then WriteToLog("MergeFiles error: " & ex.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "NavigateWithDom"
    ''' <summary>
    ''' Walks depth first. Each child's absolute path is the parent path plus "/" and the node name;
    ''' ProcessNode decides what to do, and the walk descends into the child unless ProcessNode
    ''' returned 2, meaning the subtree was inserted, replaced or deliberately passed over. Comment
    ''' and text nodes get paths ending in "#comment" or "#text", which CommentExists and InsertNode
    ''' cut back to the parent. An exception ends only this level's loop; the caller's loop carries
    ''' on.
    ''' </summary>
    Public Shared Sub NavigateWithDom(ByVal children As XmlNodeList, ByVal xPath As String, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing)
        Try

            If Not (children Is Nothing) Then
                'Force each node's children to be traversed.
                Dim i As Integer
                Dim locationPath() As String
                For i = 0 To children.Count - 1
                    Dim skipChildren As Boolean = False
                    Dim duplicateSection As Boolean = False
                    Dim child As XmlNode = children.Item(i)
                    'ignore XmlDeclaration nodes
                    If child.GetType().Name = "XmlDeclaration" Then Continue For
                    Dim ElementName As String = child.Name
                    ' The array grows to index i so each child's path sits in its own slot. A
                    ' skipped declaration leaves its slot empty.
                    ReDim Preserve locationPath(i)
                    locationPath(i) = xPath & "/" & ElementName
                    'check if section is duplicated
                    If child.HasChildNodes And Not child.GetType.Name = "XmlComment" Then
                        duplicateSection = DuplicateSiblingCheck(child)
                    End If
                    Dim attributes As XmlAttributeCollection = child.Attributes
                    ' An xmlns first attribute creates a manager that binds "ns" to that URI, and
                    ' the manager passes down to every descendant. XPath 1.0 has no default
                    ' namespace, so each segment from here on gets "ns:" inserted before its name:
                    ' "/configuration" becomes "/ns:configuration", and a child becomes
                    ' "/ns:configuration/ns:appSettings".
                    If Not attributes Is Nothing AndAlso attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower = "xmlns" Then
                        XmlNameSpace = New XmlNamespaceManager(targetDoc.NameTable)
                        XmlNameSpace.AddNamespace("ns", attributes(0).Value)
                    End If
                    If Not XmlNameSpace Is Nothing Then locationPath(i) = locationPath(i).Insert(locationPath(i).LastIndexOf("/") + 1, "ns:")
                    If ProcessNode(targetDoc, locationPath(i), child, attributes, XmlNameSpace, duplicateSection) = 2 Then
                        skipChildren = True
                    End If
                    If Not skipChildren Then
                        NavigateWithDom(child.ChildNodes, locationPath(i), XmlNameSpace)
                    End If
                Next
                ' Inner calls write this field too, but the outermost call finishes last, so the
                ' manager from the top level is what OrderSections receives.
                m_XmlNameSpace = XmlNameSpace
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error navigating XML: " & ex.Message, MsgBoxStyle.Critical)
            If createLog Then WriteToLog("Error navigating XML: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "ProcessNode"
    ''' <summary>
    ''' Returns 2 when the node was inserted or replaced, or is a duplicated section whether
    ''' inserted or already present. It returns 1 when the target already holds the node. It returns
    ''' 0 when an insert or delete fails or an exception is caught, because the function then ends
    ''' without a Return. NavigateWithDom descends into children for any result other than 2.
    ''' </summary>
    Private Shared Function ProcessNode(ByRef targetDoc As XmlDocument, ByVal xpath As String, ByVal sourceNode As XmlNode, Optional ByVal attributes As XmlAttributeCollection = Nothing, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing, Optional ByVal duplicateSection As Boolean = False) As Integer
        Try
            Dim nodeExists As String 'return value of NodeExists function
            'if node is a duplicated section, duplicate and insert
            If duplicateSection Then
                nodeExists = DuplicatedSectionNodeExists(targetDoc, xpath, sourceNode, attributes, XmlNameSpace)
                If nodeExists = "0" Then
                    If InsertNode(targetDoc, xpath, sourceNode, XmlNameSpace) = False Then Exit Function
                    Return 2
                Else
                    'duplicate section exists - skip it
                    Return 2
                End If
            End If
            'process all other node types
            If sourceNode.GetType.Name = "XmlComment" Or sourceNode.GetType.Name = "XmlText" Then
                'if xpath location already has the comment move to next node
                If CommentExists(targetDoc, xpath, sourceNode, XmlNameSpace) Then
                    Return 1 'comment alread exists
                Else
                    nodeExists = "0"
                End If
            Else
                nodeExists = Form1.NodeExists(targetDoc, xpath, sourceNode, attributes, XmlNameSpace)
            End If
            ' Example: source <add key="x" value="1"/> at "/configuration/appSettings/add" with
            ' target value="2". NodeExists returns "[@key='x' and @value='2']", DeleteNode removes
            ' that target element, InsertNode appends the source copy, and 2 is returned. The
            ' replacement lands at the end of the parent, not at the old position.
            If nodeExists <> "0" And nodeExists <> "1" Then
                If DeleteNode(targetDoc, xpath, nodeExists, XmlNameSpace) Then
                    If InsertNode(targetDoc, xpath, sourceNode, XmlNameSpace) Then Return 2
                End If
            Else
                If nodeExists = "0" Then
                    If InsertNode(targetDoc, xpath, sourceNode, XmlNameSpace) = False Then Exit Function
                    Return 2
                Else
                    Return 1 'node already exists
                End If
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("ProcessNode error: " & ex.Message)
            If createLog Then WriteToLog("ProcessNode error: " & ex.Message)
        End Try
    End Function
#End Region

#Region "NodeExists"
    ''' <summary>
    ''' Looks up the target by path plus a predicate on the source's first attribute only, so that
    ''' attribute acts as the key. "0" means not found. "1" means found and equal, equal apart from
    ''' letter case, or differing only in attributes the target lacks. A returned predicate names
    ''' the first target attribute whose value differs, so DeleteNode selects exactly that node. "2"
    ''' means the source has attributes and the target node has none.
    ''' </summary>
    Private Shared Function NodeExists(ByVal targetDoc As XmlDocument, ByVal xpath As String, ByVal sourceNode As XmlNode, Optional ByVal sourceAttributes As XmlAttributeCollection = Nothing, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing) As String
        Try
            Dim strAttributes As String = ""
#Region "If sourceAttributes"
            ' An xmlns first attribute is not used as the key, because a namespace declaration is
            ' not reachable on XPath's attribute axis. Otherwise the path gains a predicate, e.g.
            ' "/configuration/appSettings/add" plus "[@key='x']".
            If Not sourceAttributes Is Nothing AndAlso sourceAttributes.Count > 0 AndAlso sourceAttributes.Item(0).Name.ToLower <> "xmlns" Then
                strAttributes = "["
                strAttributes &= "@" & sourceAttributes(0).Name & "=" & XPathLiteral(sourceAttributes(0).Value) & "]"
            End If
#End Region
            Dim targetNode As XmlNode
            xpath &= strAttributes
            If Not XmlNameSpace Is Nothing Then
                targetNode = targetDoc.SelectSingleNode(xpath, XmlNameSpace)
            Else
                targetNode = targetDoc.SelectSingleNode(xpath)
            End If
            If Not targetNode Is Nothing Then
                Dim targetAttributes As XmlAttributeCollection = targetNode.Attributes
#Region "If targetAttributes"
                If Not targetAttributes Is Nothing Then
                    If targetAttributes.Count > 0 Then
                        '1 if sources merge node are not equal
                        If sourceNode.OuterXml.ToLower <> targetNode.OuterXml.ToLower Then
                            ' Starts at index 1 because the first attribute already matched
                            ' through the predicate. When only child content differs, no attribute
                            ' mismatch is found, "1" is returned and the walk descends to compare
                            ' the children.
                            For i As Integer = 1 To sourceAttributes.Count - 1 'skip namespace 
                                For Each anAttribute As XmlAttribute In targetAttributes
                                    If sourceAttributes.Item(i).Name = anAttribute.Name AndAlso sourceAttributes.Item(i).Value.ToUpper <> anAttribute.Value.ToUpper Then
                                        ' Drops the closing "]" to extend the predicate, so
                                        ' "[@key='x']" becomes "[@key='x' and @value='2']". It
                                        ' uses the target's value, so the predicate selects the
                                        ' existing target node for deletion.
                                        strAttributes = strAttributes.Remove(strAttributes.Length - 1)
                                        strAttributes &= " and @" & anAttribute.Name & "=" & XPathLiteral(anAttribute.Value) & "]"
                                        Return strAttributes
                                    End If
                                Next
                            Next
                        End If
                        Return "1" 'xpath end node exists matches completely
                    Else
#Region "If sourceAttributes"
                        'targetAttributes do not exist
                        If Not sourceAttributes Is Nothing Then
                            'sourceAttributes exist but targetAttributes are missing
                            If sourceAttributes.Count > 0 Then Return "2" Else Return "1"
                        End If
#End Region
                    End If
                Else
                    'targetAttributes = nothing
                    If Not sourceAttributes Is Nothing Then
                        'sourceAttributes exist but targetAttributes are missing
                        If sourceAttributes.Count > 0 Then Return "2" Else Return "1"
                    End If
                End If
#End Region
            Else
                Return "0" 'xpath on last node in sourceNode does not exist
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in NodeExists: " & ex.Message)
            If createLog Then WriteToLog("Error in NodeExists: " & ex.Message)
            ' "1" leaves the target node as it is after a failed lookup. Any other code deletes or inserts.
            Return "1"
        End Try

    End Function
#End Region

#Region "XPathLiteral"
    ''' <summary>
    ''' Quotes an attribute value for an XPath predicate. XPath has no escape character, so a value
    ''' holding an apostrophe goes in double quotes, and one holding both kinds is joined by concat().
    ''' </summary>
    Private Shared Function XPathLiteral(ByVal value As String) As String
        ' Examples: "abc" gives 'abc', "it's" gives "it's" in double quotes, and a'b"c gives
        ' concat('a', "'", 'b"c').
        If value.IndexOf("'") = -1 Then Return "'" & value & "'"
        If value.IndexOf("""") = -1 Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "', ""'"", '") & "')"
    End Function
#End Region

#Region "CommentExists"
    ''' <summary>
    ''' The incoming path ends in the node's name, "#comment" or "#text". Cutting it at the last "/"
    ''' and adding a node test turns "/configuration/#comment" into "/configuration/comment()". The
    ''' value match is exact and case-sensitive, and a match anywhere among the parent's comments or
    ''' text counts, whatever its position. On error it returns False, so the node gets appended.
    ''' </summary>
    Private Shared Function CommentExists(ByVal targetDoc As XmlDocument, ByVal xpath As String, ByVal sourceNode As XmlNode, ByVal xmlnsmgr As XmlNamespaceManager) As Boolean
        Try
            xpath = xpath.Substring(0, xpath.LastIndexOf("/"))
            If sourceNode.NodeType = XmlNodeType.Comment Then
                xpath &= "/comment()"
            Else
                xpath &= "/text()"
            End If
            Dim targetNodes As XmlNodeList
            If xmlnsmgr Is Nothing Then
                targetNodes = targetDoc.SelectNodes(xpath)
            Else
                targetNodes = targetDoc.SelectNodes(xpath, xmlnsmgr)
            End If
            If targetNodes.Count > 0 Then
                For Each targetNode As XmlNode In targetNodes
                    If sourceNode.Value = targetNode.Value Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            If Not silent Then MsgBox("Error in CommentExists: " & ex.Message)
            If createLog Then WriteToLog("Error inCommentExists: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "DuplicatedSectionNodeExists"
    ''' <summary>
    ''' Extends the path with BuildXpath's predicate covering all attributes plus each child's name
    ''' and attributes, so a repeated section matches only a target sibling with the same identity.
    ''' With an xmlns first attribute no predicate is added, and any same-named element counts as
    ''' present. The results "1" and "0" use the same string codes ProcessNode compares.
    ''' </summary>
    Private Shared Function DuplicatedSectionNodeExists(ByVal targetDoc As XmlDocument, ByVal xpath As String, ByVal sourceNode As XmlNode, Optional ByVal sourceAttributes As XmlAttributeCollection = Nothing, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing) As String
        Try
            Dim targetNode As XmlNode
            Dim strAttributes As String = ""
#Region "If sourceAttributes"
            If Not sourceAttributes Is Nothing Then
                If sourceAttributes.Count > 0 Then
                    If sourceAttributes.Item(0).Name.ToLower <> "xmlns" Then
                        xpath &= BuildXpath(sourceNode, xpath, XmlNameSpace)
                    End If
                Else
                    xpath &= BuildXpath(sourceNode, xpath, XmlNameSpace)
                End If
            Else
                xpath &= BuildXpath(sourceNode, xpath, XmlNameSpace)
            End If
#End Region
            If Not XmlNameSpace Is Nothing Then
                targetNode = targetDoc.SelectSingleNode(xpath, XmlNameSpace)
            Else
                targetNode = targetDoc.SelectSingleNode(xpath)
            End If
            If Not targetNode Is Nothing Then
                Return "1"
            Else
                Return "0"
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in NodeExists: " & ex.Message)
            If createLog Then WriteToLog("Error in NodeExists: " & ex.Message)
        End Try
    End Function
#End Region

#Region "BuildXpath"
    Private Shared Function BuildXpath(ByVal node As XmlNode, ByVal xpath As String, ByVal XMLNameSpace As XmlNamespaceManager) As String
        Try
            Dim prefix As String = ""
            If Not XMLNameSpace Is Nothing Then prefix = "ns:"
            Dim attributes As XmlAttributeCollection = node.Attributes
            Dim strAttributes = ""
            If Not attributes Is Nothing Then
                Dim i As Integer
                'build attributes for node
                If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower <> "xmlns" Then
                    strAttributes = "["
                    For i = 0 To attributes.Count - 1
                        strAttributes &= "@" & attributes(i).Name & "=" & XPathLiteral(attributes(i).Value) & " and "
                    Next
                End If
                'if there are no sourceNode child nodes exit the loop
                If Not node.HasChildNodes Then
                    strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5) & "]"
                    BuildXpath = strAttributes
                    Exit Function
                End If
                'add attributes for the child node
                If strAttributes.Length = 0 Then strAttributes = "["
                Dim children As System.Xml.XmlNodeList = node.ChildNodes
                For Each child As XmlNode In children
                    'append child node and attributes
                    If child.NodeType = XmlNodeType.Comment Then
                        strAttributes &= "comment()"
                    ElseIf child.NodeType = XmlNodeType.Element Then
                        strAttributes &= prefix & child.Name
                    Else
                        strAttributes &= "text()"
                    End If
                    Dim childAttributes As XmlAttributeCollection = child.Attributes
                    If Not childAttributes Is Nothing Then
                        If childAttributes.Count > 0 Then
                            strAttributes &= "["
                            For Each childAttribute As XmlAttribute In childAttributes
                                strAttributes &= "@" & childAttribute.Name & "=" & XPathLiteral(childAttribute.Value) & " and "
                            Next
                            strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5)
                            strAttributes &= "] and "
                        Else
                            strAttributes &= " and "
                        End If
                    Else
                        strAttributes &= " and "
                    End If
                Next
                'if another child remains add ' and ' otherwise add ']'
                If strAttributes.LastIndexOf(" and ") = strAttributes.Length - 5 Then
                    strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5)
                    strAttributes &= "]"
                Else
                    strAttributes &= "]"
                End If
            End If
            BuildXpath = strAttributes
        Catch ex As Exception
            If Not silent Then MsgBox("Error in BuildXPath: " & ex.Message)
            If createLog Then WriteToLog("Error in BuildXPath: " & ex.Message)
            BuildXpath = ""
        End Try
    End Function
#End Region

#Region "DeleteNode"
    ''' <summary>
    ''' Appends the predicate from NodeExists, if any, selects the first match and detaches it from
    ''' its parent. Undoing a removal means adding the node back, so the restore entry is recorded
    ''' as "Add". When nothing matches it returns the default False. Only XmlException is caught
    ''' here; other exceptions reach the caller's handler.
    ''' </summary>
    Private Shared Function DeleteNode(ByRef targetDoc As XmlDocument, ByVal xpath As String, Optional ByVal attributeValue As String = "", Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing) As Boolean
        Try
            xpath &= attributeValue
            Dim node As XmlNode
            'returns a merge node based on the path and conditionally based on the attributes
            If Not XmlNameSpace Is Nothing Then
                node = targetDoc.SelectSingleNode(xpath, XmlNameSpace)
            Else
                node = targetDoc.SelectSingleNode(xpath)
            End If
            If Not node Is Nothing Then
                If Not node.ParentNode Is Nothing Then node.ParentNode.RemoveChild(node)
                If createRestoreFile Then BuildRestoreFile(xpath, node, "Add", XmlNameSpace)
                myListBox.Items.Add("Removed: " & node.OuterXml)
                If createLog Then WriteToLog("Removed: " & node.OuterXml)
                Return True
            End If
        Catch ex As XmlException
            If Not silent Then MsgBox("Error in DeleteNode: " & ex.Message)
            If createLog Then WriteToLog("Error in DeleteNode: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "InsertNode"
    Private Shared Function InsertNode(ByRef targetDoc As XmlDocument, ByVal xpath As String, ByVal newNode As XmlNode, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing) As Boolean
        Try
            Dim node As XmlNode
            ' Length minus (Length minus the index) is just the index of the last "/", so this is
            ' the prefix before that slash.
            Dim parentPath As String = xpath.Substring(0, xpath.Length - (xpath.Length - xpath.LastIndexOf("/")))
            If Not XmlNameSpace Is Nothing Then
                node = targetDoc.SelectSingleNode(parentPath, XmlNameSpace)
            Else
                node = targetDoc.SelectSingleNode(parentPath)
            End If
            If Not node Is Nothing Then
                ' A node from another document cannot be appended directly, so a deep copy is
                ' imported into targetDoc first. AppendChild places it after the parent's existing
                ' children. The restore entry is "Remove" because undoing an insert means deleting
                ' it.
                node.AppendChild(targetDoc.ImportNode(newNode, True))
                If createRestoreFile Then BuildRestoreFile(xpath, newNode, "Remove", XmlNameSpace)
                myListBox.Items.Add("Added: " & newNode.OuterXml)
                If createLog Then WriteToLog("Added: " & newNode.OuterXml)
                Return True
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("InsertNode error: " & ex.Message)
            If createLog Then WriteToLog("InsertNode error: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "DuplicateSiblingCheck"
    ''' <summary>
    ''' Counts the parent's children with the same Name, the node itself included, so a count above
    ''' 1 means at least one sibling shares the name; two &lt;location&gt; siblings give 2 and True.
    ''' Only names are compared, not attributes. A Nothing node gives False.
    ''' </summary>
    Private Shared Function DuplicateSiblingCheck(ByVal node As XmlNode) As Boolean
        Try
            Dim iDupCount As Integer = 0
            If Not node Is Nothing Then
                'locate the parent node -- this how we locate the collection of children
                Dim siblingNodes As System.Xml.XmlNodeList = node.ParentNode.ChildNodes
                For Each siblingNode As XmlNode In siblingNodes
                    'determine if this particular child has the same name
                    If siblingNode.Name = node.Name Then
                        iDupCount += 1
                    End If
                Next
                If iDupCount > 1 Then
                    'duplicate elments with the same name have been found
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("DuplicateSiblingCheck error: " & ex.Message)
            If createLog Then WriteToLog("DuplicateSiblingCheck error: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "BuildRestoreFile"
    ''' <summary>
    ''' Rebuilds the node's ancestor chain from the path as real elements and wraps it in an element
    ''' named by method ("Add" or "Remove"). A copy of the node goes into the innermost ancestor,
    ''' and the result is appended under restoreDoc's operation root. The output has the
    ''' operation/add/remove shape that PatchFile reads, so a restore file can be applied later as
    ''' an instruction file.
    ''' </summary>
    Private Shared Function BuildRestoreFile(ByVal xpath As String, ByVal xnode As XmlNode, ByVal method As String, Optional ByVal XMLNameSpace As XmlNamespaceManager = Nothing)
        Dim xPaths() As String
        Dim xp As String = ""
        Dim xpR As String = ""
        Dim hasNamespace As Boolean = False
        Dim restoreXMLDoc As New XmlDocument
        Dim i As Integer
        ' debugLine marks the last step reached and is shown as "Debug line" in the error message.
        Dim debugLine As Integer = 0
        Try
            xPaths = SplitXPath(xpath)
            If Not xPaths Is Nothing Then
                Dim attributeXML As String
                Dim nameStart, valueStart As Integer()
                Dim attribCount As Integer
                Dim xPathSubstring As String
                Dim tempAttrib As Integer
                ' The last segment is the node itself and is skipped.
                ' "/configuration/appSettings/add[@key='x']" gives xp
                ' "<configuration><appSettings>" and xpR "</appSettings></configuration>".
                For i = 0 To xPaths.Length - 2
                    attributeXML = ""
                    debugLine = 1
                    ' The first namespaced segment becomes an opening tag with an xmlns attribute
                    ' holding the URI bound to "ns". Descendant elements inherit that default
                    ' namespace in XML, so later segments only drop the prefix.
                    If xPaths(i).IndexOf("ns:") > -1 Then
                        If hasNamespace Then
                            xPaths(i) = xPaths(i).Replace("ns:", "")
                        Else
                            xPaths(i) = xPaths(i).Replace("ns:", "")
                            xPaths(i) = xPaths(i) & " xmlns=""" & XMLNameSpace.LookupNamespace("ns") & """"
                            hasNamespace = True
                        End If
                    End If
                    debugLine = 2
                    'extract xml for the attribute and its node
                    If xPaths(i).IndexOf("[@") > 0 Then
                        xPathSubstring = xPaths(i).Substring(xPaths(i).IndexOf("@"))
                        attribCount = 0
                        'count the number of attributes in the xPath
                        Do While xPathSubstring.IndexOf("@") > -1
                            ReDim Preserve nameStart(attribCount)
                            ReDim Preserve valueStart(attribCount)
                            nameStart(attribCount) = xPathSubstring.IndexOf("@") + 1
                            valueStart(attribCount) = xPathSubstring.IndexOf("='") + 2
                            xPathSubstring = xPathSubstring.Substring(valueStart(attribCount))
                            If xPathSubstring.IndexOf("@") > -1 Then
                                xPathSubstring = xPathSubstring.Substring(xPathSubstring.IndexOf("@"))
                            End If
                            attribCount += 1
                        Loop
                        'remove attribute(s) from the xPath
                        tempAttrib = 0
                        xPathSubstring = xPaths(i).Substring(xPaths(i).IndexOf("@"))
                        debugLine = 3
                        Do Until tempAttrib >= nameStart.Length
                            attributeXML = attributeXML & " " & xPathSubstring.Substring(nameStart(tempAttrib), (valueStart(tempAttrib) - nameStart(tempAttrib) - 2)) & "=""" & xPathSubstring.Substring(valueStart(tempAttrib), xPathSubstring.IndexOf("'", valueStart(tempAttrib)) - valueStart(tempAttrib)) & """"
                            tempAttrib += 1
                            If tempAttrib < nameStart.Length Then
                                xPathSubstring = xPathSubstring.Substring(valueStart(tempAttrib))
                                xPathSubstring = xPathSubstring.Substring(xPathSubstring.IndexOf("@"))
                            End If
                        Loop
                        debugLine = 4
                        xPaths(i) = xPaths(i).Substring(0, xPaths(i).Length - (xPaths(i).Length - xPaths(i).IndexOf("[@")))
                    End If
                    If xPaths(i) <> "" Then
                        xp &= "<" & xPaths(i) & attributeXML & ">"
                        ' A closing tag cannot carry attributes, so the xmlns text is cut off
                        ' before the tag goes into xpR.
                        If xPaths(i).IndexOf("xmlns") > -1 Then
                            xPaths(i) = xPaths(i).Substring(0, xPaths(i).Length - (xPaths(i).Length - xPaths(i).IndexOf(" xmlns")))
                        End If
                        xpR = "</" & xPaths(i) & ">" & xpR
                    End If
                Next
                debugLine = 5
                Dim restoreXMLDFrag As XmlDocumentFragment = restoreDoc.CreateDocumentFragment
                Dim restoreXMLFragNode As XmlNode = restoreDoc.SelectSingleNode("/operation")
                debugLine = 6
                ' Example result:
                ' "<Remove><configuration><appSettings></appSettings></configuration></Remove>".
                ' It is built in a scratch document so the node can be placed before the whole
                ' entry is copied into restoreDoc.
                restoreXMLDFrag.InnerXml = "<" & method & ">" & xp & xpR & "</" & method & ">"
                restoreXMLDoc.LoadXml("<operation/>")
                debugLine = 7
                Dim restoreXMLDocNode As XmlNode = restoreXMLDoc.SelectSingleNode("/operation")
                restoreXMLDocNode.AppendChild(restoreXMLDoc.ImportNode(restoreXMLDFrag, True))
                debugLine = 8
                If hasNamespace Then
                    ' Finds the innermost ancestor. Without a namespace GetXPathSubstring supplies
                    ' the parent path, giving "/operation/Remove/configuration/appSettings" in the
                    ' example. With one, the path keeps its "ns:" prefixes and the manager
                    ' resolves them.
                    restoreXMLDocNode = restoreXMLDoc.SelectSingleNode("/operation/" & method & xpath.Substring(0, xpath.Length - (xpath.Length - xpath.LastIndexOf("/"))), XMLNameSpace)
                Else
                    restoreXMLDocNode = restoreXMLDoc.SelectSingleNode("/operation/" & method & GetXPathSubstring(xpath))
                End If
                debugLine = 9
                restoreXMLDocNode.AppendChild(restoreXMLDoc.ImportNode(xnode, True))
                If hasNamespace Then
                    restoreXMLDocNode = restoreXMLDoc.SelectSingleNode("/operation/" & method, XMLNameSpace)
                Else
                    restoreXMLDocNode = restoreXMLDoc.SelectSingleNode("/operation/" & method)
                End If
                debugLine = 10
                ' Only the filled method element is imported into restoreDoc; the scratch
                ' operation wrapper is left behind.
                restoreXMLFragNode.AppendChild(restoreDoc.ImportNode(restoreXMLDocNode, True))
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in building restore file: " & ex.Message & " Debug line: " & debugLine.ToString & vbCrLf & "xPath = " & xpath & vbCrLf & "xNode = " & xnode.InnerXml, MsgBoxStyle.Critical)
            If createLog Then WriteToLog("Error in building restore file: " & ex.Message)
        End Try
    End Function
#End Region

#Region "GetXPathSubstring"
    Private Shared Function GetXPathSubstring(ByVal xpath As String) As String
        Try
            Dim xpathStr As String = ""
            Dim iFirstBracket As Integer = 0
            Dim iCutPoint As Integer = 0
            Dim iNextBracket As Integer = 0
            If xpath.Contains("[") Then
                iFirstBracket = xpath.IndexOf("[")
                iNextBracket = xpath.IndexOf("]", iFirstBracket)
                iCutPoint = xpath.LastIndexOf("/")
                If iCutPoint > iFirstBracket And iCutPoint < iNextBracket Then
                    xpathStr = xpath.Substring(0, xpath.Length - (xpath.Length - xpath.IndexOf("[")))
                    xpath = xpathStr
                End If
            End If
            xpathStr = xpath.Substring(0, xpath.Length - (xpath.Length - xpath.LastIndexOf("/")))
            Return xpathStr
        Catch ex As Exception
            GetXPathSubstring = ""
        End Try
    End Function
#End Region

#Region "SplitXPath"
    Private Shared Function SplitXPath(ByVal xpath As String) As String()
        Try
            Dim xpaths() As String
            Dim firstbracket As Integer = 0
            Dim firstSlash As Integer = 0
            Dim nextBracket As Integer = 0
            Dim nextSlash As Integer = 0
            Dim level As Integer = 0
            While xpath.Length > 0
                If xpath.IndexOf("/") = 0 Then xpath = xpath.Substring(1)
                firstSlash = xpath.IndexOf("/")
                firstbracket = xpath.IndexOf("[")
                If firstbracket <> -1 Then
                    nextBracket = xpath.IndexOf("]", firstbracket)
                End If
                'no brackets stop searching
                If firstbracket <> -1 Then
                    While firstbracket < firstSlash And firstSlash <> -1
                        While nextBracket < firstSlash
                            firstbracket = xpath.IndexOf("[", nextBracket)
                            nextBracket = xpath.IndexOf("]", firstbracket)
                        End While
                        firstbracket = xpath.IndexOf("[", nextBracket)
                        firstSlash = xpath.IndexOf("/", nextBracket)
                    End While
                End If
                ReDim Preserve xpaths(level)
                If firstSlash = -1 Then
                    xpaths(xpaths.Length - 1) = xpath
                    xpath = ""
                Else
                    xpaths(xpaths.Length - 1) = xpath.Substring(0, firstSlash)
                    xpath = xpath.Substring(firstSlash)
                End If
                level += 1
            End While
            Return xpaths
        Catch ex As Exception
            If Not silent Then MsgBox("SplitXPath error: " & ex.Message)
            If createLog Then WriteToLog("SplitXPath: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "PatchFile"
    ''' <summary>
    ''' The instruction document's operation root is read child by child. A child named add, in any
    ''' letter case, has its own children walked from document level like a merge source, so they
    ''' must spell the full chain from the target's root element. A child named remove hands its
    ''' first child to RemoveNodes, and other children are passed over. Output and restore saving
    ''' follow MergeFiles; OrderSections is not called here.
    ''' </summary>
    Public Shared Function PatchFile(ByVal xmlFile As String, ByVal targetFile As String, Optional ByVal outputFile As String = "", Optional ByVal restoreFile As String = "") As Boolean
        Try
            Dim action As String = ""
            If restoreFile.Length > 0 Then
                Dim restorefile_fi As New IO.FileInfo(restoreFile)
                If IO.Directory.Exists(restorefile_fi.DirectoryName) Then
                    createRestoreFile = True
                    restoreDoc = New XmlDocument
                    restoreDoc.LoadXml("<operation/>")
                End If
            End If
            If IO.File.Exists(xmlFile) Then
                xmlDoc = New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlFile)
                If IO.File.Exists(targetFile) Then
                    targetDoc = New XmlDocument
                    targetDoc.XmlResolver = Nothing
                    targetDoc.Load(targetFile)
                    'log sources section
                    If createLog Then
                        WriteToLog("Patching " & targetFile)
                        WriteToLog("XML file: " & xmlFile)
                    End If
                    If outputFile.Length > 0 Then If createLog Then WriteToLog("Output file: " & outputFile)
                    If restoreFile.Length > 0 Then If createLog Then WriteToLog("Restore file: " & restoreFile)
                    ' Example: <operation><add><configuration><appSettings><add key="x"
                    ' value="1"/></appSettings></configuration></add></operation> adds that key.
                    ' Only the top-level children's names are checked against add and remove.
                    Dim xNode As XmlNode = xmlDoc.SelectSingleNode("/operation")
                    Dim NodeList As XmlNodeList = xNode.ChildNodes
                    For Each node As XmlNode In NodeList
                        action = node.Name.ToLower
                        If action = "add" Then
                            Dim children As XmlNodeList = node.ChildNodes
                            NavigateWithDom(children, "")
                        ElseIf action = "remove" Then
                            ' Only the block's first child node is processed, so each remove block
                            ' carries a single tree.
                            RemoveNodes(targetDoc, node.FirstChild, "")
                        End If
                    Next
                Else
                    MsgBox("Target file does not exist")

                End If
            Else
                MsgBox("Source file does not exist")
            End If
            'create output file if there are any updates
            If outputFile.Length > 0 Then
                Dim fi As New IO.FileInfo(outputFile)
                If IO.Directory.Exists(fi.DirectoryName) Then
                    targetDoc.Save(outputFile)
                    CleanXML(outputFile)
                End If
            Else
                targetDoc.Save(targetFile)
                CleanXML(targetFile)
            End If
            If createRestoreFile = True Then
                restoreDoc.Save(restoreFile)
                CleanXML(restoreFile)
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Patch File error: " & ex.Message)
            If createLog Then WriteToLog("Patch File error: " & ex.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "RemoveNodes"
    Private Shared Function RemoveNodes(ByRef targetDoc As XmlDocument, ByVal sourceNode As XmlNode, ByVal xpath As String) As Boolean
        Try
            Dim children As XmlNodeList = sourceNode.ChildNodes
            Dim xpaths As New ArrayList
            Dim XmlNameSpace As XmlNamespaceManager = Nothing
            GetXPaths(sourceNode, XmlNameSpace, , xpaths)
            Dim i As Integer = 0
            If Not xpaths Is Nothing Then
                While i < xpaths.Count
                    Dim node As XmlNode
                    If Not XmlNameSpace Is Nothing Then
                        node = targetDoc.SelectSingleNode(xpaths(i), XmlNameSpace)
                    Else
                        node = targetDoc.SelectSingleNode(xpaths(i))
                    End If
                    If Not node Is Nothing Then
                        ' An element holding text has a text child node, so it is not deleted by
                        ' this test.
                        If node.ChildNodes.Count = 0 Then DeleteNode(targetDoc, xpaths(i), , XmlNameSpace)
                    End If
                    i += 1
                End While
            End If
            Return True
        Catch ex As Exception
            If Not silent Then MsgBox("RemoveNode error: " & ex.Message)
            If createLog Then WriteToLog("RemoveNode error: " & ex.Message)
            Return False
        End Try
    End Function
    Private Shared Function MoveUpPath(ByVal xPath As String) As String
        Dim iLastBracket As Integer
        Dim iCutPoint As Integer
        Try
            While xPath.IndexOf("[") > -1
                iLastBracket = xPath.LastIndexOf("[")
                Dim iNextBracket As Integer = xPath.LastIndexOf("]")
                iCutPoint = xPath.LastIndexOf("/")
                If iCutPoint < iLastBracket Then
                    xPath = xPath.Substring(0, iLastBracket)
                ElseIf iCutPoint > iLastBracket And iCutPoint < iNextBracket Then
                    xPath = xPath.Substring(0, iLastBracket)
                Else
                    Exit While
                End If
            End While
            Return xPath.Substring(0, xPath.LastIndexOf("/"))
        Catch ex As Exception
            If Not silent Then MsgBox("MoveUpPath error: " & ex.Message)
            If createLog Then WriteToLog("MoveUpPath error: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the first-child chain down from node, building the path with attribute predicates.
    ''' xp keeps the path above the deepest non-text node, and lastNode ends as that node's parent,
    ''' whose path is xp. If the matching target node has no same-named siblings, it returns one
    ''' path per child of lastNode, each following that child's first-child chain. Otherwise it
    ''' returns a single path with BuildXpath's whole-content predicate.
    ''' </summary>
    Private Shared Function GetXPath(ByRef node As XmlNode, ByRef namespaces As XmlNamespaceManager) As String()
        Try
            Dim xpath As String = ""
            Dim xp As String = ""
            Dim x As String = ""
            Dim prefix As String = ""
            Dim currentNode As XmlNode = node
            Dim lastNode As XmlNode = Nothing
            While Not currentNode Is Nothing
                Dim hasNamespace As Boolean = False
                If currentNode.NodeType = XmlNodeType.Element Then
                    Dim attributes As XmlAttributeCollection = currentNode.Attributes
                    If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower = "xmlns" Then
                        namespaces = New XmlNamespaceManager(targetDoc.NameTable)
                        If attributes.Item(0).Prefix = "" Then
                            namespaces.AddNamespace(String.Empty, attributes.Item(0).Value)
                            prefix = String.Empty
                        Else
                            prefix = attributes.Item(0).Prefix
                            namespaces.AddNamespace(prefix, attributes.Item(0).Value)
                            prefix &= ":"
                        End If
                    End If
                    ' The prefix set by an earlier xmlns stays in use for all deeper elements,
                    ' because it is declared outside the loop.
                    x = "/" & prefix & currentNode.Name
                    Dim strAttributes As String = ""
                    If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower <> "xmlns" Then
                        strAttributes = "["
                        For i As Integer = 0 To attributes.Count - 1
                            strAttributes &= "@" & attributes(i).Name & "=" & XPathLiteral(attributes(i).Value) & " and "
                        Next
                        If strAttributes.LastIndexOf(" and ") = strAttributes.Length - 5 Then
                            strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5)
                            strAttributes &= "]"
                        Else
                            strAttributes &= "]"
                        End If
                    End If
                    x &= strAttributes
                End If
                If currentNode.NodeType = XmlNodeType.Comment Then
                    x = "/comment()"
                End If
                If currentNode.NodeType = XmlNodeType.Text Then
                    x = ""
                    hasNamespace = True
                End If
                If hasNamespace = False Then xp = xpath
                xpath &= x
                If hasNamespace = False Then lastNode = currentNode
                hasNamespace = False
                currentNode = currentNode.FirstChild
            End While
            lastNode = lastNode.ParentNode

            Dim duplicateSiblings As Boolean
            If Not namespaces Is Nothing Then
                duplicateSiblings = DuplicateSiblingCheck(targetDoc.SelectSingleNode(xp, namespaces))
            Else
                duplicateSiblings = DuplicateSiblingCheck(targetDoc.SelectSingleNode(xp))
            End If
            If duplicateSiblings = False Then
                Dim childNodes As XmlNodeList = lastNode.ChildNodes
                Dim xpaths(childNodes.Count - 1) As String
                Dim iPath As Integer = 0
                For Each child As XmlNode In childNodes
                    xpath = ""
                    While Not child Is Nothing
                        If child.NodeType = XmlNodeType.Element Then
                            Dim attributes As XmlAttributeCollection = child.Attributes
                            If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower = "xmlns" Then
                                If attributes.Item(0).Prefix = "" Then
                                    namespaces.AddNamespace("", attributes.Item(0).Value)
                                    prefix = ":"
                                Else
                                    prefix = attributes.Item(0).Prefix
                                    namespaces.AddNamespace(prefix, attributes.Item(0).Value)
                                    prefix &= ":"
                                End If
                            End If
                            x = "/" & prefix & child.Name
                            Dim strAttributes As String = ""
                            If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower <> "xmlns" Then
                                strAttributes = "["
                                For i As Integer = 0 To attributes.Count - 1
                                    strAttributes &= "@" & attributes(i).Name & "=" & XPathLiteral(attributes(i).Value) & " and "
                                Next
                                If strAttributes.LastIndexOf(" and ") = strAttributes.Length - 5 Then
                                    strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5)
                                    strAttributes &= "]"
                                Else
                                    strAttributes &= "]"
                                End If
                            End If
                            x &= strAttributes
                        ElseIf child.NodeType = XmlNodeType.Comment Then
                            x = "/comment()"
                        ElseIf child.NodeType = XmlNodeType.Text Then
                            x = ""
                        End If
                        xpath &= x
                        child = child.FirstChild
                    End While
                    xpaths(iPath) = xp & xpath
                    iPath += 1
                Next
                Return xpaths
            Else
                xpath = BuildXpath(lastNode, xp, namespaces)
                Dim xPaths(0) As String
                xPaths(0) = xp & xpath
                Return xPaths
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in GetXPath: " & ex.Message, MsgBoxStyle.Critical)
            If createLog Then WriteToLog("Error in GetXPath: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recursive and post-order: each child's paths are added before the node's own, which is the
    ''' order RemoveNodes relies on. The namespaces and prefix arguments are ByRef, so a namespace
    ''' found on an ancestor creates the manager once and prefixes every deeper element name.
    ''' Attribute predicates use every attribute, and comments and text end in comment() or text().
    ''' </summary>
    Private Shared Function GetXPaths(ByRef node As XmlNode, ByRef namespaces As XmlNamespaceManager, Optional ByVal previousXpath As String = "", Optional ByRef xPaths As ArrayList = Nothing, Optional ByRef prefix As String = "") As ArrayList
        Dim xpath As String = ""
        Dim x As String = ""
        Dim x1 As String = ""
        Try
            Dim attributes As XmlAttributeCollection
            If node.NodeType = XmlNodeType.Element Then
                attributes = node.Attributes
                'if original node is an element, check for a namespace and process accordingly
                If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower = "xmlns" Then
                    If namespaces Is Nothing Then
                        namespaces = New XmlNamespaceManager(targetDoc.NameTable)
                    End If
                    ' Only an xmlns first attribute counts as a namespace declaration here.
                    ' ProcessNamespaces picks the prefix used from this node downward.
                    ProcessNamespaces(namespaces, prefix, attributes.Item(0))
                End If
                'Build local xpath
                If prefix.Length > 0 Then x1 = prefix & ":"
                x = previousXpath & "/" & x1 & node.Name
                Dim strAttributes As String = ""
                If attributes.Count > 0 AndAlso attributes.Item(0).Name.ToLower <> "xmlns" Then
                    strAttributes = "["
                    For i As Integer = 0 To attributes.Count - 1
                        strAttributes &= "@" & attributes(i).Name & "=" & XPathLiteral(attributes(i).Value) & " and "
                    Next
                    If strAttributes.LastIndexOf(" and ") = strAttributes.Length - 5 Then
                        strAttributes = strAttributes.Remove(strAttributes.LastIndexOf(" and "), 5)
                        strAttributes &= "]"
                    Else
                        strAttributes &= "]"
                    End If
                End If
                x &= strAttributes
            End If
            If node.NodeType = XmlNodeType.Comment Then
                x = previousXpath & "/comment()"
            End If
            If node.NodeType = XmlNodeType.Text Then
                x = previousXpath & "/text()"
            End If
            xpath &= x
            Dim list As XmlNodeList = node.ChildNodes
            For Each child As XmlNode In list
                GetXPaths(child, namespaces, x, xPaths, prefix)
            Next
            ' Removes escaped CR/LF pairs so they do not end up inside the path.
            xpath = xpath.Replace("&#xD;&#xA;", "")
            xPaths.Add(xpath)
            Return xPaths
        Catch ex As Exception
            If Not silent Then MsgBox("Error in GetXPaths: " & ex.Message, MsgBoxStyle.Critical)
            If createLog Then WriteToLog("Error in GetXPaths: " & ex.Message)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' For a default namespace it reuses a non-empty prefix already bound to the same URI;
    ''' otherwise prefix becomes "ns1". Either way "ns1" is bound to this URI as well, so queries
    ''' can always use it. A prefixed attribute supplies its own prefix.
    ''' </summary>
    Private Shared Function ProcessNamespaces(ByRef nsmgr As XmlNamespaceManager, ByRef prefix As String, ByVal xmlAttribute As XmlAttribute) As Boolean
        Try
            If xmlAttribute.Prefix = "" Then
                For Each ns As Object In nsmgr
                    If ns <> "" AndAlso xmlAttribute.Value = nsmgr.LookupNamespace(ns) Then
                        prefix = ns
                        Exit For
                    End If
                Next
                'default namespace so assign a prefix
                nsmgr.AddNamespace("ns1", xmlAttribute.Value)
                If prefix.Length = 0 Then prefix = "ns1"
            Else
                prefix = xmlAttribute.Prefix
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in ProcessNamespaces: " & ex.Message, MsgBoxStyle.Critical)
            If createLog Then WriteToLog("Error in ProcessNamespaces: " & ex.Message)
            Return False
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Builds a log name from a fixed prefix and the current time in MMddyy-HHmmss format, placed
    ''' in the target file's folder. It returns an empty string when no target is known or it cannot
    ''' be found.
    ''' </summary>
    Public Shared Function CreateLogFileName() As String
        Try
            If targetFileLoc.Length > 0 Then
                If Dir(targetFileLoc) IsNot Nothing Then
                    Dim targetfileFI As New System.IO.FileInfo(targetFileLoc)
                    Return System.IO.Path.Combine(targetfileFI.DirectoryName, "PSConfigUtil_" & System.DateTime.Now.ToString("MMddyy-HHmmss") & ".log")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            If Not silent Then MsgBox("Error in CreateLogFileName: " & ex.Message, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Moves configSections to be the first element child of configuration, because the .NET
    ''' configuration system requires it there. With children [comment, appSettings,
    ''' configSections], appSettings becomes firstElement and configSections is moved before it. If
    ''' configSections is already the first element, nothing moves. A target with no configuration
    ''' root is left as it is and still returns True.
    ''' </summary>
    Public Shared Function OrderSections(ByRef targetDoc As XmlDocument, Optional ByVal XmlNameSpace As XmlNamespaceManager = Nothing) As Boolean
        Try
            Dim xPath As String
            Dim xNode As XmlNode
            Dim firstElement As XmlNode
            xPath = "/configuration"
            firstElement = Nothing
            xNode = Nothing
            If Not XmlNameSpace Is Nothing Then
                xNode = targetDoc.SelectSingleNode(xPath, XmlNameSpace)
            Else
                xNode = targetDoc.SelectSingleNode(xPath)
            End If
            If Not xNode Is Nothing Then
                Dim NodeList As XmlNodeList = xNode.ChildNodes
                For i As Integer = 0 To NodeList.Count - 1
                    Dim node As XmlNode = NodeList(i)
                    ' firstElement holds the first element child of configuration, so leading comments
                    ' are passed over.
                    If node.NodeType = XmlNodeType.Element And firstElement Is Nothing Then
                        firstElement = node
                        If firstElement.Name.ToLower = "configsections" Then
                            Exit For
                        End If
                    End If
                    If node.Name.ToLower = "configsections" Then
                        ' InsertBefore on a node already in the tree moves it rather than copying
                        ' it, so the section is not duplicated.
                        xNode.InsertBefore(node, firstElement)
                        Exit For
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            If Not silent Then MsgBox("OrderSections error: " & ex.Message)
            If createLog Then WriteToLog("OrderSections error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites a saved file, turning each escaped "&amp;#xD;&amp;#xA;" pair back into a literal
    ''' line break. The whole file is read into memory and the reader is closed before the same path
    ''' is reopened for writing.
    ''' </summary>
    Public Shared Sub CleanXML(ByVal file As String)
        Try
            Dim sr As New IO.StreamReader(file)
            Dim xml As String = sr.ReadToEnd
            sr.Close()
            xml = xml.Replace("&#xD;&#xA;", vbCrLf)
            Dim swrite As New IO.StreamWriter(file)
            swrite.Write(xml)
            swrite.Close()
        Catch ex As Exception
            If Not silent Then MsgBox("Error cleaning XML: " & ex.Message, MsgBoxStyle.Information)
            If createLog Then WriteToLog("Error cleaning XML: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens in append mode and closes after each entry, so every line reaches the file at once and
    ''' earlier runs' entries are kept.
    ''' </summary>
    Public Shared Sub WriteToLog(ByVal entry As String)
        Try
            Dim sw As New IO.StreamWriter(logfileLoc, True)
            sw.WriteLine(entry)
            sw.Close()
        Catch ex As Exception
            If Not silent Then MsgBox("Error writing to log: " & ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub

#End Region

#Region "Browse and save functions"
    Private Sub btnSourceBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSourceBrowse.Click
        GetFileName(txtSourceFile, "Select source file...")
    End Sub

    Private Sub btnTargetBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTargetBrowse.Click
        GetFileName(txtTargetFile, "Select target file...")
    End Sub

    Private Sub btnBrowseXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseXML.Click
        GetFileName(txtXMLFile, "Select XML file...", "XML Files (*.xml)|*.xml|All Files (*.*)|*.*")
    End Sub

    ''' <summary>
    ''' CheckFileExists means only existing files can be picked. The chosen path is copied into the
    ''' given text box only when the dialog returns OK with a name.
    ''' </summary>
    Private Sub GetFileName(ByVal textBox As TextBox, ByVal caption As String, Optional ByVal filter As String = "")
        With OpenFileDialog1
            If filter.Length = 0 Then
                .Filter = "Config Files (*.config)|*.config|Text Files (*.txt)|*.txt|XML Files (*.xml)|*.xml|All Files (*.*)|*.*"
            Else
                .Filter = filter
            End If
            .FilterIndex = 1
            .Title = caption
            .CheckFileExists = True
            .CheckPathExists = True
            .ValidateNames = True
            .DereferenceLinks = True
            .InitialDirectory = "C:\"
            If .ShowDialog(Me) = DialogResult.OK AndAlso .FileName <> "" Then
                textBox.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Unlike GetFileName this does not require the file to exist, so new output, restore or log
    ''' names can be chosen; only the folder must exist.
    ''' </summary>
    Private Sub SaveFileName(ByVal textBox As TextBox, Optional ByVal title As String = "", Optional ByVal filter As String = "")
        With SaveFileDialog1
            If filter.Length = 0 Then
                .Filter = "Config Files (*.config)|*.config|Text Files (*.txt)|*.txt|XML Files (*.xml)|*.xml|All Files (*.*)|*.*"
            Else
                .Filter = filter
            End If
            .FilterIndex = 1
            If title.Length = 0 Then
                .Title = "Select or create output file..."
            Else
                .Title = title
            End If
            .CheckPathExists = True
            .InitialDirectory = "C:\"
            If .ShowDialog(Me) = DialogResult.OK AndAlso .FileName <> "" Then
                textBox.Text = .FileName
            End If
        End With
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        SaveFileName(txtOutputFile)
    End Sub
    Private Sub btnSaveRestoreFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveRestoreFile.Click
        SaveFileName(txtRestoreFile, "Select XML file...", "XML Files (*.xml)|*.xml|All Files (*.*)|*.*")
    End Sub
    Private Sub btnSaveLogFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveLogFile.Click
        SaveFileName(txtLogFile)
    End Sub
#End Region

#Region "Enable, Disable widgets on the form"
    ''' <summary>
    ''' An instruction file is not offered while a source file is set, and the XML browse button
    ''' comes back only when both the source and restore boxes are empty. This keeps the two input
    ''' modes, and restore with instructions, apart.
    ''' </summary>
    Private Sub txtSourceFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSourceFile.TextChanged
        EnableMerge()
        If txtSourceFile.Text.Length > 0 Then
            btnBrowseXML.Enabled = False
        ElseIf txtRestoreFile.Text.Length = 0 Then
            btnBrowseXML.Enabled = True
        End If
    End Sub

    Private Sub txtTargetFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTargetFile.TextChanged
        EnableMerge()
    End Sub

    ''' <summary>
    ''' A set instruction file disables source browsing and restore-file selection, matching the
    ''' rule that restore files are not made in instruction mode.
    ''' </summary>
    Private Sub txtXMLFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtXMLFile.TextChanged
        EnableMerge()
        If txtXMLFile.Text.Length > 0 Then
            btnSourceBrowse.Enabled = False
            btnSaveRestoreFile.Enabled = False
        Else
            btnSourceBrowse.Enabled = True
            btnSaveRestoreFile.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enables Merge once a target and either input is present. It sets Enabled only to True.
    ''' </summary>
    Private Sub EnableMerge()
        If (txtSourceFile.Text.Length > 0 Or txtXMLFile.Text.Length > 0) AndAlso txtTargetFile.Text.Length > 0 Then
            btnMerge.Enabled = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The command-line text goes to the console and the longer form text to a message box, chosen
    ''' by displayWindow.
    ''' </summary>
    Public Shared Sub DisplayHelp(Optional ByVal displayWindow As Boolean = False)
        Dim buf As New System.Text.StringBuilder
        Dim bufWindow As New System.Text.StringBuilder
        buf.Append("PSConfigUtil will either merge a source XML based file into a target XML based file, " & vbCrLf)
        buf.Append("or update an XML based file with instructions written in an XML instruction " & vbCrLf)
        buf.Append("file. This utility can be used from a Windows form or command line. Note: The source " & vbCrLf)
        buf.Append("and target file must have the same root node." & vbCrLf)

        buf.Append("Command line usage:" & vbCrLf)
        buf.Append("PSConfigUtil /sourcefile=c:/directory/file1.config OR xml=your.xml " & vbCrLf)
        buf.Append("/targetfile=c:/directory/file2.config [/outputfile=c:/directory/file3.config]" & vbCrLf)
        buf.Append("[/restorefile=c:/directory/file4.config] [/silent]" & vbCrLf)
        buf.Append("[/logfile=c:/directory/file5.log]" & vbCrLf)

        bufWindow.Append("PSConfigUtil is a utility that will either merge a source XML based file " & vbCrLf)
        bufWindow.Append("into a target XML based file, or update an XML based file with instructions " & vbCrLf)
        bufWindow.Append("written in an XML instruction file. This utility can be used from a Windows " & vbCrLf)
        bufWindow.Append("form or from a command line. Note: The source and target file must have the " & vbCrLf)
        bufWindow.Append("same root node." & vbCrLf)
        bufWindow.Append("" & vbCrLf)
        bufWindow.Append("To merge a source file into a target file, specify the source and target file " & vbCrLf)
        bufWindow.Append("and then click the Merge button. You may optionally specify an output file to " & vbCrLf)
        bufWindow.Append("direct the merged output to that file and not alter the target file. " & vbCrLf)
        bufWindow.Append("" & vbCrLf)
        bufWindow.Append("If you are using an XML instruction file, specify the XML instruction file and target " & vbCrLf)
        bufWindow.Append("file and click merge. You may optionally specify an output file to direct the " & vbCrLf)
        bufWindow.Append("merged output to that file and not alter the target file." & vbCrLf)
        bufWindow.Append("" & vbCrLf)
        bufWindow.Append("A restorefile may be specified. This will create an uninstall XML file that will " & vbCrLf)
        bufWindow.Append("restore the merged or patched file back to the original state when ran through " & vbCrLf)
        bufWindow.Append("this utility. Creating a restorefile is not allowed when using an XML instruction file." & vbCrLf)
        bufWindow.Append("" & vbCrLf)
        bufWindow.Append("A logfile can be created by checking the Create log file checkbox. This will create " & vbCrLf)
        bufWindow.Append("a logfile in the target file directory named PSConfigUtil_<date-time>.log'. You may " & vbCrLf)
        bufWindow.Append("specify a log file name in the textbox next to the Create log file checkbox. " & vbCrLf)

        If displayWindow Then MsgBox(bufWindow.ToString, MsgBoxStyle.Information) Else Console.Write(buf)
    End Sub
#Region "Button Click Event Code"
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        DisplayHelp(True)

    End Sub

    ''' <summary>
    ''' Entering the XML box while a source or restore file is set shows a notice and moves focus
    ''' back to the conflicting box.
    ''' </summary>
    Private Sub txtXMLFile_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtXMLFile.Enter
        If txtSourceFile.Text.Length > 0 Then
            MsgBox("Please clear entry for Source File before specifying an XML File")
            txtSourceFile.Focus()
        End If
        If txtRestoreFile.Text.Length > 0 Then
            MsgBox("Please clear entry for Restore File before specifying an XML File")
            txtRestoreFile.Focus()
        End If
    End Sub

    Private Sub txtSourceFile_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSourceFile.Enter
        If txtXMLFile.Text.Length > 0 Then
            MsgBox("Please clear entry for XML File before specifying a Source File")
            txtXMLFile.Focus()
        End If

    End Sub

    ''' <summary>
    ''' The log name box and its browse button are usable only while the log checkbox is ticked.
    ''' </summary>
    Private Sub chkLogFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLogFile.CheckedChanged
        If chkLogFile.Checked Then
            txtLogFile.Enabled = True
            btnSaveLogFile.Enabled = True
        Else
            txtLogFile.Enabled = False
            btnSaveLogFile.Enabled = False
        End If
    End Sub

    Private Sub btnClearListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearListBox.Click
        ListBox1.Items.Clear()
    End Sub

    ''' <summary>
    ''' Setting the boxes to empty raises their TextChanged handlers, which re-enable the browse
    ''' buttons, and unchecking the box disables the log controls.
    ''' </summary>
    Private Sub btnClearEntries_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearEntries.Click
        txtSourceFile.Text = ""
        txtXMLFile.Text = ""
        txtTargetFile.Text = ""
        txtOutputFile.Text = ""
        txtRestoreFile.Text = ""
        chkLogFile.Checked = False
        txtLogFile.Text = ""
    End Sub

    ''' <summary>
    ''' Entering the restore box while an instruction file is set sends focus back to the XML box.
    ''' </summary>
    Private Sub txtRestoreFile_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRestoreFile.Enter
        If txtXMLFile.Text.Length > 0 Then
            MsgBox("Creating a restore file when using a XML Instruction File is not allowed.")
            txtXMLFile.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A restore file blocks instruction-file browsing, and the XML browse button returns only when
    ''' the source box is empty too.
    ''' </summary>
    Private Sub txtRestoreFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRestoreFile.TextChanged
        If txtRestoreFile.Text.Length > 0 Then
            btnBrowseXML.Enabled = False
        ElseIf txtSourceFile.Text.Length = 0 Then
            btnBrowseXML.Enabled = True
        End If
    End Sub

#End Region

    Private Sub Form1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
    End Sub

End Class
