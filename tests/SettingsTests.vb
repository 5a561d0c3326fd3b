'' WinForms and the X server are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The settings file that frmConfig writes and frmMulti reads.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SavedDisplaysAreReadBackByANewFile()
        ' The random folder does not exist yet, so Save must create it.
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "ssPlus.xml")
        Dim cnf As New clsXmlFile(Of clsConfig)(file)
        cnf.Item.ExPath = "/savers"
        cnf.Item.EveryDisplay = True
        For Each divide As DIVIDE_SCREEN_MODE In {DIVIDE_SCREEN_MODE.TWO, DIVIDE_SCREEN_MODE.FOUR}
            Dim info As New clsDisplayInfo With {.Index = cnf.Item.DisplayList.Count, .Divide = divide}
            ' The enum value is the loop bound, so TWO adds 2 entries and FOUR adds 4. Format
            ' writes the enum's name, giving paths such as /savers/FOUR-1.scr.
            For i As Integer = 1 To divide
                info.Saver.List.Add(New clsSSInfo With {.FileName = String.Format("/savers/{0}-{1}.scr", divide, i)})
            Next
            cnf.Item.DisplayList.Add(info)
        Next
        Assert.True(cnf.Save())

        Dim read As clsConfig = New clsXmlFile(Of clsConfig)(file).Item
        Assert.Equal("/savers", read.ExPath)
        Assert.True(read.EveryDisplay)
        ' Each Index was the list count at the moment it was added, giving 0 and then 1.
        Assert.Equal({0, 1}, read.DisplayList.Select(Function(d) d.Index))
        Assert.Equal({2, 4}, read.DisplayList.Select(Function(d) CInt(d.Divide)))
        Assert.Equal({"/savers/FOUR-1.scr", "/savers/FOUR-2.scr", "/savers/FOUR-3.scr", "/savers/FOUR-4.scr"},
                     read.DisplayList(1).Saver.List.Select(Function(s) s.FileName))
    End Sub

    <Fact>
    Public Sub UnreadableFileGivesNewSettingsAndUnwritableFileIsNotSaved()
        '' A file where the settings folder should be:
        Dim blocker As String = Path.GetTempFileName()
        ' The temp file holds text that is not XML.
        File.WriteAllText(blocker, "not xml")

        ' Deserialize fails, so Item falls back to a new clsConfig with its defaults.
        Dim cnf As New clsXmlFile(Of clsConfig)(blocker)
        Assert.True(cnf.Item.EveryDisplay)
        Assert.Empty(cnf.Item.DisplayList)

        ' The folder part of the path is a file, so CreateDirectory throws and Save returns False.
        Assert.False(New clsXmlFile(Of clsConfig)(Path.Combine(blocker, "ssPlus.xml")).Save())
    End Sub

End Class
