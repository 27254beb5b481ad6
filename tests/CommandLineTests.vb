''' <summary>
''' Runs the built PSConfigUtil.exe under mono as a user runs it from the command line, always with
''' /silent, since a message box waits for a click.
''' </summary>
Public Class CommandLineTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Holds the standard output of the most recent Run call and is overwritten by each run; only
    ''' HelpPrintsUsage reads it.
    ''' </summary>
    Private output As String = ""

    Public Sub New()
        ' The base constructor runs first and creates Folder, so the copy has a destination; each
        ' test then launches its own copy of the program from the test folder.
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PSConfigUtil.exe"), Path.Combine(Folder, "PSConfigUtil.exe"))
    End Sub

    ''' <summary>Runs the program with the given switches and returns its exit code.</summary>
    Private Function Run(ByVal ParamArray args() As String) As Integer
        ' Every argument, and the program path, is wrapped in double quotes so a path with spaces
        ' stays one argument, and /silent is always appended last; for example Run("/sf=a b")
        ' starts mono "<Folder>/PSConfigUtil.exe" "/sf=a b" /silent.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Folder, "PSConfigUtil.exe") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")) & " /silent")
        ' Redirecting standard output requires UseShellExecute to be False.
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            ' Output is read to the end before waiting, so the child never blocks on a full output
            ' pipe while this side waits for it to exit.
            output = p.StandardOutput.ReadToEnd()
            ' A run that is still going after 60 seconds fails the test instead of hanging it; the
            ' exit code is read only after the process has ended.
            Assert.True(p.WaitForExit(60000), "PSConfigUtil did not end")
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Only builds the path inside Folder; it neither checks for nor creates the file.
    ''' </summary>
    Private Function Pathed(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    <Fact>
    Public Sub MergeIntoOutputFileLeavesTargetAlone()
        Dim target As String = Write("target.config", TargetXml)
        Write("source.config", SourceXml)
        Assert.Equal(0, Run("/sourcefile=" & Pathed("source.config"), "/targetfile=" & target, "/outputfile=" & Pathed("output.config")))

        Dim doc As XmlDocument = Load("output.config")
        ' The target has no configSections, so this shows the source's configSections arrives as
        ' the first child of configuration.
        Assert.Equal("configSections", doc.DocumentElement.FirstChild.Name)
        Assert.Equal("new", Value(doc, "A"))
        ' Key A is replaced in place rather than added a second time.
        Assert.Equal(1, doc.SelectNodes("/configuration/appSettings/add[@key='A']").Count)
        Assert.Equal("2", Value(doc, "B"))
        Assert.Equal("3", Value(doc, "C"))
        ' local-name() is used because assemblyBinding sits in the
        ' urn:schemas-microsoft-com:asm.v1 namespace, which a plain name step would not match.
        Assert.NotNull(doc.SelectSingleNode("/configuration/runtime/*[local-name()='assemblyBinding']"))
        Assert.Equal(TargetXml, IO.File.ReadAllText(target))

        ' A key holding an apostrophe still finds its own entry, and a failed lookup (the prefixed
        ' attribute on the source root) deletes nothing.
        Write("target.config", "<configuration><appSettings><add key=""A"" value=""1"" /><add key=""it's"" value=""old"" /></appSettings></configuration>")
        ' The source root carries a prefixed xmlns:xdt attribute, which has no counterpart in the
        ' target root.
        Write("source.config", "<configuration xmlns:xdt=""urn:x""><appSettings><add key=""it's"" value=""new"" /><add key=""C"" value=""3"" /></appSettings></configuration>")
        Assert.Equal(0, Run("/sf=" & Pathed("source.config"), "/tf=" & target))
        doc = Load("target.config")
        Assert.Equal("1", Value(doc, "A"))
        ' The XPath is written out here with double quotes, because Value puts the key between
        ' single quotes and the apostrophe in it's would end that literal early.
        Assert.Equal("new", doc.SelectSingleNode("/configuration/appSettings/add[@key=""it's""]/@value").Value)
        Assert.Equal("3", Value(doc, "C"))
        ' Exactly three entries remain: A kept at 1, it's replaced, and C added, so nothing was
        ' removed.
        Assert.Equal(3, doc.SelectNodes("/configuration/appSettings/add").Count)
    End Sub

    <Fact>
    Public Sub MergeInPlaceWithShortSwitches()
        ' "/logs" inside a path is no switch.
        Directory.CreateDirectory(Pathed("logs"))
        Write("logs/target.config", TargetXml)
        Write("logs/source.config", SourceXml)
        ' Both paths contain /logs, yet the run must still treat them as the values of /sf and /tf
        ' and merge into logs/target.config.
        Assert.Equal(0, Run("/sf=" & Pathed("logs/source.config"), "/tf=" & Pathed("logs/target.config")))
        Dim doc As XmlDocument = Load("logs/target.config")
        Assert.Equal("new", Value(doc, "A"))
        Assert.Equal("3", Value(doc, "C"))
    End Sub

    <Fact>
    Public Sub RepeatedSectionsAreMatchedByContent()
        ' Admin is the same text in both files, so it should be matched as one section and not
        ' doubled.
        Const Admin As String = "<location path=""admin""><system.web><authorization><deny users=""?"" /></authorization></system.web></location>"
        Write("target.config", "<configuration>" & Admin & "<location path=""other""><appSettings /></location></configuration>")
        Write("source.config", "<configuration>" & Admin & "<location path=""api""><system.web><authorization><allow users=""*"" /></authorization></system.web></location>" &
            "<location path=""other""><system.web /></location><location path=""note""><!-- kept --><appSettings /></location></configuration>")
        Assert.Equal(0, Run("/sf=" & Pathed("source.config"), "/tf=" & Pathed("target.config")))
        Dim doc As XmlDocument = Load("target.config")
        Assert.Equal(1, doc.SelectNodes("/configuration/location[@path='admin']").Count)
        ' The api location exists only in the source, so it is added along with its allow rule.
        Assert.Equal(1, doc.SelectNodes("/configuration/location[@path='api']/system.web/authorization/allow").Count)
        ' A section whose content differs is added beside the one with the same attributes.
        Assert.Equal(2, doc.SelectNodes("/configuration/location[@path='other']").Count)
        ' A comment inside a source section is carried into the target.
        Assert.NotNull(doc.SelectSingleNode("/configuration/location[@path='note']/comment()"))
    End Sub

    <Fact>
    Public Sub PatchFromInstructionFile()
        Write("target.config", TargetXml)
        Write("patch.xml", PatchXml)
        ' With /xml and no source file, the add block is merged in and the remove block is deleted
        ' from the target.
        Assert.Equal(0, Run("/xml=" & Pathed("patch.xml"), "/targetfile=" & Pathed("target.config")))
        Dim doc As XmlDocument = Load("target.config")
        Assert.Equal("patched", Value(doc, "A"))
        Assert.Equal("4", Value(doc, "D"))
        ' Value returns Nothing when no entry has the key, so Null here means B was removed.
        Assert.Null(Value(doc, "B"))
        Assert.NotNull(doc.SelectSingleNode("/configuration/system.web/compilation[@debug='true']"))
    End Sub

    <Fact>
    Public Sub RestoreFileUndoesTheMerge()
        Write("target.config", TargetXml)
        Write("source.config", SourceXml)
        ' /rf writes a restore file whose root is operation, the same shape as PatchXml.
        Assert.Equal(0, Run("/sf=" & Pathed("source.config"), "/tf=" & Pathed("target.config"), "/rf=" & Pathed("restore.xml")))
        Assert.Equal("operation", Load("restore.xml").DocumentElement.Name)

        ' Applying the restore file as /xml undoes the merge: A returns to old, B stays, C goes,
        ' and configSections and assemblyBinding are removed.
        Assert.Equal(0, Run("/xml=" & Pathed("restore.xml"), "/tf=" & Pathed("target.config")))
        Dim doc As XmlDocument = Load("target.config")
        Assert.Equal("old", Value(doc, "A"))
        Assert.Equal("2", Value(doc, "B"))
        Assert.Null(Value(doc, "C"))
        Assert.Null(doc.SelectSingleNode("/configuration/configSections"))
        Assert.Null(doc.SelectSingleNode("//*[local-name()='assemblyBinding']"))
    End Sub

    <Fact>
    Public Sub LogFileNamedOrBesideTheTarget()
        Write("target.config", TargetXml)
        Write("source.config", SourceXml)
        ' With /of the target stays as written, so the second run below merges into the same
        ' original text.
        Assert.Equal(0, Run("/sf=" & Pathed("source.config"), "/tf=" & Pathed("target.config"), "/of=" & Pathed("output.config"), "/logfile=" & Pathed("run.log")))
        Dim log As String = IO.File.ReadAllText(Pathed("run.log"))
        Assert.Contains("Added: <add key=""C"" value=""3"" />", log)
        ' A replaced value is logged as a removal of the old entry, alongside the addition of the
        ' new one.
        Assert.Contains("Removed: <add key=""A"" value=""old"" />", log)

        ' /l with no file name writes a PSConfigUtil_*.log beside the target, and the target is in
        ' Folder.
        Assert.Equal(0, Run("/sf=" & Pathed("source.config"), "/tf=" & Pathed("target.config"), "/l"))
        Dim logs() As String = Directory.GetFiles(Folder, "PSConfigUtil_*.log")
        ' Exactly one match also shows that the first run, which used /logfile, created no
        ' default-named log.
        Assert.Single(logs)
        Assert.Contains("Added: ", IO.File.ReadAllText(logs(0)))
    End Sub

    <Fact>
    Public Sub HelpPrintsUsage()
        Assert.Equal(0, Run("/?"))
        ' Usage text goes to standard output, which Run captured into output.
        Assert.Contains("Command line usage:", output)
    End Sub

    <Fact>
    Public Sub ErrorsExitWithOneAndChangeNothing()
        Dim target As String = Write("target.config", TargetXml)
        Dim source As String = Write("source.config", SourceXml)
        Dim bad As String = Write("bad.config", "<configuration><appSettings>")

        ' Every failure exits with 1 and reports its message in the file named by /logfile.
        Assert.Equal(1, Run("/sf=" & source, "/logfile=" & Pathed("e1.log")))
        Assert.Contains("PSConfigPatch failed: /targetfile=your.config is required.", IO.File.ReadAllText(Pathed("e1.log")))

        Assert.Equal(1, Run("/sf=" & Pathed("absent.config"), "/tf=" & target, "/logfile=" & Pathed("e2.log")))
        Assert.Contains("absent.config must exist.", IO.File.ReadAllText(Pathed("e2.log")))

        Assert.Equal(1, Run("/sf=" & source, "/tf=" & target, "/of=" & Path.Combine(Folder, "absent", "output.config"), "/logfile=" & Pathed("e3.log")))
        Assert.Contains("must exist.", IO.File.ReadAllText(Pathed("e3.log")))

        ' bad.config has unclosed elements, so loading it fails inside the merge.
        Assert.Equal(1, Run("/sf=" & bad, "/tf=" & target, "/logfile=" & Pathed("e4.log")))
        Assert.Contains("MergeFiles failure", IO.File.ReadAllText(Pathed("e4.log")))

        ' /l without a target has nowhere to put the log.
        Assert.Equal(1, Run("/sf=" & source, "/l"))

        ' After all the failed runs, target and source still hold exactly their original text.
        Assert.Equal(TargetXml, IO.File.ReadAllText(target))
        Assert.Equal(SourceXml, IO.File.ReadAllText(source))
        Assert.False(Directory.Exists(Path.Combine(Folder, "absent")))
    End Sub
End Class
