Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#Region "Main form Control Variables"
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents txtSourceFile As System.Windows.Forms.TextBox
    Friend WithEvents txtTargetFile As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnSourceBrowse As System.Windows.Forms.Button
    Friend WithEvents btnTargetBrowse As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOutputFile As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnMerge As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents txtRestoreFile As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSaveRestoreFile As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseXML As System.Windows.Forms.Button
    Friend WithEvents txtXMLFile As System.Windows.Forms.TextBox
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnSaveLogFile As System.Windows.Forms.Button
    Friend WithEvents chkLogFile As System.Windows.Forms.CheckBox
    Friend WithEvents btnClearListBox As System.Windows.Forms.Button
    Friend WithEvents btnClearEntries As System.Windows.Forms.Button
#End Region

    ' Dispose -- Clean up any resources being used.
    '
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)

        ' Base class will also dispose controls contained by this control.
        '
        If Disposing Then

            ' Dispose any components owned by this control.
            '
            If Not (components Is Nothing) Then

                components.Dispose()

            End If

        End If

        MyBase.Dispose(Disposing)

    End Sub

    ' Required by the Windows Form Designer
    '
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer.
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    '
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtSourceFile = New System.Windows.Forms.TextBox()
        Me.txtTargetFile = New System.Windows.Forms.TextBox()
        Me.btnMerge = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnSourceBrowse = New System.Windows.Forms.Button()
        Me.btnTargetBrowse = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtOutputFile = New System.Windows.Forms.TextBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.txtRestoreFile = New System.Windows.Forms.TextBox()
        Me.btnSaveRestoreFile = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtXMLFile = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnBrowseXML = New System.Windows.Forms.Button()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.btnSaveLogFile = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkLogFile = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnClearListBox = New System.Windows.Forms.Button()
        Me.btnClearEntries = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtSourceFile
        '
        Me.txtSourceFile.Location = New System.Drawing.Point(128, 16)
        Me.txtSourceFile.Name = "txtSourceFile"
        Me.txtSourceFile.Size = New System.Drawing.Size(304, 20)
        Me.txtSourceFile.TabIndex = 0
        Me.txtSourceFile.Text = ""
        '
        'txtTargetFile
        '
        Me.txtTargetFile.Location = New System.Drawing.Point(128, 96)
        Me.txtTargetFile.Name = "txtTargetFile"
        Me.txtTargetFile.Size = New System.Drawing.Size(304, 20)
        Me.txtTargetFile.TabIndex = 1
        Me.txtTargetFile.Text = ""
        '
        'btnMerge
        '
        Me.btnMerge.Enabled = False
        Me.btnMerge.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMerge.Location = New System.Drawing.Point(224, 328)
        Me.btnMerge.Name = "btnMerge"
        Me.btnMerge.Size = New System.Drawing.Size(104, 32)
        Me.btnMerge.TabIndex = 2
        Me.btnMerge.Text = "Merge"
        '
        'ListBox1
        '
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(8, 376)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(504, 199)
        Me.ListBox1.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 23)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Source File:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 23)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Target File:"
        '
        'btnSourceBrowse
        '
        Me.btnSourceBrowse.Location = New System.Drawing.Point(440, 16)
        Me.btnSourceBrowse.Name = "btnSourceBrowse"
        Me.btnSourceBrowse.Size = New System.Drawing.Size(64, 23)
        Me.btnSourceBrowse.TabIndex = 6
        Me.btnSourceBrowse.Text = "Browse"
        '
        'btnTargetBrowse
        '
        Me.btnTargetBrowse.Location = New System.Drawing.Point(440, 96)
        Me.btnTargetBrowse.Name = "btnTargetBrowse"
        Me.btnTargetBrowse.Size = New System.Drawing.Size(64, 23)
        Me.btnTargetBrowse.TabIndex = 7
        Me.btnTargetBrowse.Text = "Browse"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 23)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Output File:"
        '
        'txtOutputFile
        '
        Me.txtOutputFile.Location = New System.Drawing.Point(128, 136)
        Me.txtOutputFile.Name = "txtOutputFile"
        Me.txtOutputFile.Size = New System.Drawing.Size(304, 20)
        Me.txtOutputFile.TabIndex = 9
        Me.txtOutputFile.Text = ""
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Location = New System.Drawing.Point(440, 136)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(64, 23)
        Me.btnSaveAs.TabIndex = 10
        Me.btnSaveAs.Text = "Save as"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(160, 160)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(272, 23)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "(Optional: Saves merged XML as a seperate file.)"
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(440, 336)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(64, 23)
        Me.btnHelp.TabIndex = 15
        Me.btnHelp.Text = "Help"
        '
        'txtRestoreFile
        '
        Me.txtRestoreFile.Location = New System.Drawing.Point(128, 200)
        Me.txtRestoreFile.Name = "txtRestoreFile"
        Me.txtRestoreFile.Size = New System.Drawing.Size(304, 20)
        Me.txtRestoreFile.TabIndex = 17
        Me.txtRestoreFile.Text = ""
        '
        'btnSaveRestoreFile
        '
        Me.btnSaveRestoreFile.Location = New System.Drawing.Point(440, 200)
        Me.btnSaveRestoreFile.Name = "btnSaveRestoreFile"
        Me.btnSaveRestoreFile.Size = New System.Drawing.Size(64, 23)
        Me.btnSaveRestoreFile.TabIndex = 18
        Me.btnSaveRestoreFile.Text = "Save as"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 200)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 23)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Restore File:"
        '
        'txtXMLFile
        '
        Me.txtXMLFile.Location = New System.Drawing.Point(128, 48)
        Me.txtXMLFile.Name = "txtXMLFile"
        Me.txtXMLFile.Size = New System.Drawing.Size(304, 20)
        Me.txtXMLFile.TabIndex = 19
        Me.txtXMLFile.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 24)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "XML Instruction File:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(24, 32)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 16)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "- or -"
        '
        'btnBrowseXML
        '
        Me.btnBrowseXML.Location = New System.Drawing.Point(440, 48)
        Me.btnBrowseXML.Name = "btnBrowseXML"
        Me.btnBrowseXML.Size = New System.Drawing.Size(64, 23)
        Me.btnBrowseXML.TabIndex = 22
        Me.btnBrowseXML.Text = "Browse"
        '
        'txtLogFile
        '
        Me.txtLogFile.Enabled = False
        Me.txtLogFile.Location = New System.Drawing.Point(128, 264)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.Size = New System.Drawing.Size(304, 20)
        Me.txtLogFile.TabIndex = 25
        Me.txtLogFile.Text = ""
        '
        'btnSaveLogFile
        '
        Me.btnSaveLogFile.Enabled = False
        Me.btnSaveLogFile.Location = New System.Drawing.Point(440, 264)
        Me.btnSaveLogFile.Name = "btnSaveLogFile"
        Me.btnSaveLogFile.Size = New System.Drawing.Size(64, 23)
        Me.btnSaveLogFile.TabIndex = 26
        Me.btnSaveLogFile.Text = "Save as"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(160, 224)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(272, 23)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "(Optional: Creates a restore XML file.)"
        '
        'chkLogFile
        '
        Me.chkLogFile.Location = New System.Drawing.Point(16, 256)
        Me.chkLogFile.Name = "chkLogFile"
        Me.chkLogFile.Size = New System.Drawing.Size(96, 32)
        Me.chkLogFile.TabIndex = 27
        Me.chkLogFile.Text = "Create log file:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(56, 288)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(424, 23)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "(Optional: Creates a log file. Alternate log file name and location may be speci" &
    "fied.)"
        '
        'btnClearListBox
        '
        Me.btnClearListBox.Location = New System.Drawing.Point(448, 584)
        Me.btnClearListBox.Name = "btnClearListBox"
        Me.btnClearListBox.Size = New System.Drawing.Size(64, 23)
        Me.btnClearListBox.TabIndex = 29
        Me.btnClearListBox.Text = "Clear Log"
        '
        'btnClearEntries
        '
        Me.btnClearEntries.Location = New System.Drawing.Point(352, 336)
        Me.btnClearEntries.Name = "btnClearEntries"
        Me.btnClearEntries.Size = New System.Drawing.Size(80, 23)
        Me.btnClearEntries.TabIndex = 30
        Me.btnClearEntries.Text = "Clear Entries"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 614)
        Me.Controls.Add(Me.btnClearEntries)
        Me.Controls.Add(Me.btnClearListBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.chkLogFile)
        Me.Controls.Add(Me.txtLogFile)
        Me.Controls.Add(Me.txtXMLFile)
        Me.Controls.Add(Me.txtRestoreFile)
        Me.Controls.Add(Me.txtOutputFile)
        Me.Controls.Add(Me.txtTargetFile)
        Me.Controls.Add(Me.txtSourceFile)
        Me.Controls.Add(Me.btnSaveLogFile)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnBrowseXML)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnSaveRestoreFile)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnTargetBrowse)
        Me.Controls.Add(Me.btnSourceBrowse)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.btnMerge)
        Me.Name = "Form1"
        Me.Text = "Config File Merge Utility"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
