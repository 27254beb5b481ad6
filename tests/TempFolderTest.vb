''' <summary>
''' Gives each test its own folder under the temp path.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    ''' <summary>
    ''' The N format gives 32 hex digits with no hyphens, so each test instance gets its own folder;
    ''' this initializer runs before the constructor body creates it.
    ''' </summary>
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "psc" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Tests compare files against this exact text to prove a file was left untouched.
    ''' </summary>
    Public Const TargetXml As String = "<configuration><appSettings><add key=""A"" value=""old"" /><add key=""B"" value=""2"" /></appSettings><runtime /></configuration>"
    ''' <summary>
    ''' Merged into TargetXml, this replaces A, adds C, and brings in configSections and a
    ''' namespaced assemblyBinding.
    ''' </summary>
    Public Const SourceXml As String = "<configuration><configSections><section name=""s"" type=""T"" /></configSections><appSettings><add key=""A"" value=""new"" /><add key=""C"" value=""3"" /></appSettings>" &
        "<runtime><assemblyBinding xmlns=""urn:schemas-microsoft-com:asm.v1""><dependentAssembly /></assemblyBinding></runtime></configuration>"
    ''' <summary>
    ''' The add block sets A to patched, adds D and a debug compilation element, and the remove
    ''' block deletes B.
    ''' </summary>
    Public Const PatchXml As String = "<operation><add><configuration><appSettings><add key=""A"" value=""patched"" /><add key=""D"" value=""4"" /></appSettings>" &
        "<system.web><compilation debug=""true"" /></system.web></configuration></add><remove><configuration><appSettings><add key=""B"" value=""2"" /></appSettings></configuration></remove></operation>"

    Protected Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>Writes text to a file in the folder and returns its full path.</summary>
    Protected Function Write(ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(Folder, name)
        ' WriteAllText overwrites, so a test can rewrite the same file mid-test; a name with a
        ' subfolder needs that folder to exist first.
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Protected Function Load(ByVal name As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(Folder, name))
        Return doc
    End Function

    Protected Shared Function Value(ByVal doc As XmlDocument, ByVal key As String) As String
        ' The key goes between single quotes, so a key containing an apostrophe breaks the
        ' expression and must be queried directly.
        Dim node As XmlNode = doc.SelectSingleNode("/configuration/appSettings/add[@key='" & key & "']")
        If node Is Nothing Then Return Nothing
        ' A matched entry is expected to carry a value attribute.
        Return node.Attributes("value").Value
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the folder together with every file the tests and the
        ' program wrote into it.
        Directory.Delete(Folder, True)
    End Sub
End Class
