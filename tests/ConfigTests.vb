''' <summary>
''' The settings dialog: frmConfig and its ucConfig tabs.
''' </summary>
Public Class ConfigTests

    ''' <summary>
    ''' The files are left empty because ucConfig uses only their names.
    ''' </summary>
    Private Function SaverFolder(ParamArray names() As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For Each name As String In names
            File.WriteAllText(Path.Combine(dir, name), String.Empty)
        Next
        Return dir
    End Function

    Private Function FileNames(list As List(Of clsSSInfo)) As IEnumerable(Of String)
        Return list.Select(Function(s) s.FileName)
    End Function

    <Fact>
    Public Sub ChosenSaversComeBackThroughDisplayInfo()
        ' b.scr is listed before a.scr, and readme.txt is added, to show the sort and the *.scr
        ' filter at work.
        Dim dir As String = SaverFolder("b.scr", "a.scr", "readme.txt")
        Using uc As New ucConfig
            uc.DisplayIndex = 1
            uc.ExPath = dir
            uc.Divide = DIVIDE_SCREEN_MODE.FOUR

            ' The panel holds a label and a chooser for each pane. OfType keeps only the choosers,
            ' in the order they were created.
            Dim choosers As List(Of ComboBox) = uc.pnlSavers.Controls.OfType(Of ComboBox)().ToList()
            Assert.Equal(4, choosers.Count)
            Assert.Equal({"", "a", "b"}, choosers(0).Items.Cast(Of String)())
            ' After sorting, item 2 is b and item 1 is a. Panes 2 and 3 stay blank.
            choosers(0).SelectedIndex = 2
            choosers(3).SelectedIndex = 1

            Dim info As clsDisplayInfo = uc.DisplayInfo
            Assert.Equal(1, info.Index)
            Assert.Equal(DIVIDE_SCREEN_MODE.FOUR, info.Divide)
            Assert.Equal({Path.Combine(dir, "b.scr"), "", "", Path.Combine(dir, "a.scr")}, FileNames(info.Saver.List))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyListFolderOrSplitLeavesNoSaver()
        Dim dir As String = SaverFolder("a.scr")
        Dim a As String = Path.Combine(dir, "a.scr")
        Using uc As New ucConfig
            uc.ExPath = dir
            uc.Divide = DIVIDE_SCREEN_MODE.TWO
            ' One entry for two panes, so the second pane is blank.
            uc.List = New List(Of clsSSInfo) From {New clsSSInfo With {.FileName = a}}
            Assert.Equal({a, ""}, FileNames(uc.List))

            uc.List = Nothing
            Assert.Equal({"", ""}, FileNames(uc.List))

            uc.List = New List(Of clsSSInfo) From {New clsSSInfo With {.FileName = a}}
            ' A missing folder empties _files and resets every chooser, so the choice made just
            ' above is lost.
            uc.ExPath = Path.Combine(dir, "missing")
            Assert.Equal({"", ""}, FileNames(uc.List))

            ' Afterwards Divide reads ZERO and no choosers remain, so List is empty.
            uc.Divide = DIVIDE_SCREEN_MODE.ZERO
            Assert.Equal(DIVIDE_SCREEN_MODE.ZERO, uc.Divide)
            Assert.Empty(uc.List)
        End Using
    End Sub

    <Fact>
    Public Sub DialogShowsSavedSettingsAndOkWritesThemBack()
        Dim dir As String = SaverFolder("a.scr", "b.scr")
        Dim a As String = Path.Combine(dir, "a.scr"), b As String = Path.Combine(dir, "b.scr")
        Dim file As String = Path.Combine(dir, "ssPlus.xml")
        ' The file does not exist yet, so Item starts as a new clsConfig with EveryDisplay True.
        Dim saved As New clsXmlFile(Of clsConfig)(file)
        saved.Item.ExPath = dir
        ' Each monitor gets one entry with its own Index and two panes, b then a.
        For i As Integer = 0 To Screen.AllScreens.Count - 1
            Dim info As New clsDisplayInfo With {.Index = i, .Divide = DIVIDE_SCREEN_MODE.TWO}
            info.Saver.List.Add(New clsSSInfo With {.FileName = b})
            info.Saver.List.Add(New clsSSInfo With {.FileName = a})
            saved.Item.DisplayList.Add(info)
        Next
        Assert.True(saved.Save())
        ' The module-wide gSetting is pointed at the file just written before the dialog is
        ' created.
        gSetting = New clsXmlFile(Of clsConfig)(file)

        Using frm As New frmConfig
            frm.Show()
            Assert.Equal(dir, frm.txtExPath.Text)
            Assert.True(frm.radEveryDisplay.Checked)
            Dim uc As ucConfig = CType(frm.tabctrlDisplays.TabPages(0).Controls(0), ucConfig)
            Assert.Equal(DIVIDE_SCREEN_MODE.TWO, uc.Divide)
            ' The saved order b, a comes back as it was, not sorted.
            Assert.Equal({b, a}, FileNames(uc.List))

            uc.Divide = DIVIDE_SCREEN_MODE.ONE
            uc.List = New List(Of clsSSInfo) From {New clsSSInfo With {.FileName = a}}
            frm.cmdOk.PerformClick()
        End Using

        ' A new clsXmlFile reads the file from disk after the form is disposed.
        Dim read As clsConfig = New clsXmlFile(Of clsConfig)(file).Item
        Assert.Equal(dir, read.ExPath)
        Assert.Equal(Screen.AllScreens.Count, read.DisplayList.Count)
        Assert.Equal(DIVIDE_SCREEN_MODE.ONE, read.DisplayList(0).Divide)
        Assert.Equal({a}, FileNames(read.DisplayList(0).Saver.List))
    End Sub

End Class
