Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports SortViz.UI.My.Resources

''' <summary>
''' xUnit builds a new instance for each test, so the constructor starts a fresh host and Dispose
''' calls CloseAll after every test.
''' </summary>
Public Class HostTests
    Implements IDisposable

    ''' <summary>
    ''' The host window's only ToolStrip; every test reads item 0 as the command, item 1 as a
    ''' separator and item 2 as the SDSS menu.
    ''' </summary>
    Private ReadOnly toolbar As ToolStrip

    Public Sub New()
        ' The licence flag is cleared before the host starts so the command begins disabled; the
        ' licensed test sets it itself, and CloseAll clears it again so it does not carry into the
        ' next test.
        frmSDSS.Licensed = False
        ' The CSV file name becomes the single layer "homes" that the last test expects in the
        ' form's layer list.
        Dim folder = SdeDbTests.CsvFolder("homes", "name,price,area", "A,100,50", "B,80,40")
        ' Both Single calls make construction fail unless Start opens exactly one window holding
        ' exactly one ToolStrip.
        toolbar = ArcMap.Host.Start({IO.Path.Combine(folder, "homes.csv")}).Single().Controls.OfType(Of ToolStrip)().Single()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' Walks down from the SDSS menu by drop-down index, so an empty path returns the menu itself
    ''' and Menu(0, 1) goes menu, then "Kalba", then its second entry "Anglų"; the cast throws if an
    ''' index reaches an item without a drop-down.
    ''' </summary>
    Private Function Menu(ByVal ParamArray path As Integer()) As ToolStripItem
        Dim item As ToolStripItem = toolbar.Items(2)
        For Each i In path
            item = CType(item, ToolStripDropDownItem).DropDownItems(i)
        Next
        Return item
    End Function

    Private Shared Function Caption(ByVal classId As String) As String
        ' Class IDs are kept without braces, so braces are added to build the UID value the
        ' command bars are searched by.
        Return ArcMap.Host.Application.Document.CommandBars.Find(New UID With {.Value = "{" & classId & "}"}).Caption
    End Function

    <Fact>
    Public Sub Registering_records_commands_and_bars_and_unregistering_removes_them()
        ' Plugin types are the exported ones with a RegisterFunction; key turns a type's GUID into
        ' its HKEY_CLASSES_ROOT path, and the doubled braces in the format string give literal
        ' braces.
        Dim plugin = GetType(SDSSCommand).Assembly.GetExportedTypes().Where(Function(t) t.GetMethod("RegisterFunction") IsNot Nothing).ToList()
        Dim key = Function(t As Type) String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", t.GUID)
        For Each t In plugin
            ' Unregistering first gives a known starting state, and the filters on plugin keys
            ' ignore other components registered in the same categories.
            t.GetMethod("UnregisterFunction").Invoke(Nothing, {t})
        Next
        Assert.DoesNotContain(ComponentCategories.Registered("MxCommands"), Function(k) plugin.Select(key).Contains(k))
        Assert.DoesNotContain(ComponentCategories.Registered("MxCommandBars"), Function(k) plugin.Select(key).Contains(k))

        For Each t In plugin
            t.GetMethod("RegisterFunction").Invoke(Nothing, {t})
        Next
        ' Five command classes and three bar classes are expected; both sides are sorted so the
        ' registration order does not matter.
        Assert.Equal({GetType(About), GetType(Lang_en_command), GetType(Lang_lt_command), GetType(Registration), GetType(SDSSCommand)}.Select(key).OrderBy(Function(k) k),
                     ComponentCategories.Registered("MxCommands").Where(Function(k) plugin.Select(key).Contains(k)).OrderBy(Function(k) k))
        Assert.Equal({GetType(Language), GetType(SDSSMenu), GetType(SDSSToolbar)}.Select(key).OrderBy(Function(k) k),
                     ComponentCategories.Registered("MxCommandBars").Where(Function(k) plugin.Select(key).Contains(k)).OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub The_toolbar_shows_the_disabled_command_and_the_menu_in_Lithuanian()
        ' The separator shows as an empty text between the command and the menu.
        Assert.Equal({"Sprendimų parama", "", "SDSS meniu"}, toolbar.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        Assert.False(toolbar.Items(0).Enabled)
        Assert.IsType(Of ToolStripSeparator)(toolbar.Items(1))
        Assert.Equal({"Kalba", "Registracija", "Apie"}, CType(Menu(), ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        Assert.Equal({"Lietuvių", "Anglų"}, CType(Menu(0), ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub English_then_Lithuanian_relabel_every_item_and_the_choice_is_kept()
        Dim ids = {SDSSCommand.ClassId, About.ClassId, Registration.ClassId, Lang_lt_command.ClassId, Lang_en_command.ClassId,
                   SDSSToolbar.ClassId, SDSSMenu.ClassId, Language.ClassId}
        ' An empty result means switching language opened no message box.
        Assert.Empty(Answering(Sub() Menu(0, 1).PerformClick()))
        Assert.Equal({"Decision support", "About", "Registration", "Lithuanian", "English", "SDSS toolbar", "SDSS menu", "Language"}, ids.Select(AddressOf Caption))
        Assert.Equal("en", common.GetValue())

        Assert.Empty(Answering(Sub() Menu(0, 0).PerformClick()))
        Assert.Equal({"Sprendimų parama", "Apie", "Registracija", "Lietuvių", "Anglų", "SDSS įrankių juosta", "SDSS meniu", "Kalba"}, ids.Select(AddressOf Caption))
        Assert.Equal("lt", common.GetValue())
        ' The toolbar is refreshed before its menu text is read back.
        ArcMap.Host.RefreshItems()
        Assert.Equal("Kalba", Menu(0).Text)
    End Sub

    <Fact>
    Public Sub Registration_says_the_licence_failed_and_the_command_stays_disabled()
        ' Without a licence, Registration shows exactly one message, the licence-failed text.
        Assert.Equal({labels.sMsgLicenceFailed}, Answering(Sub() Menu(1).PerformClick()))
        ArcMap.Host.RefreshItems()
        Assert.False(toolbar.Items(0).Enabled)
        Assert.False(frmSDSS.Licensed)
    End Sub

    <Fact>
    Public Sub About_shows_the_about_text()
        Assert.Equal({labels.ResourceManager.GetString("About_message")}, Answering(Sub() Menu(2).PerformClick()))
    End Sub

    <Fact>
    Public Sub Once_licensed_the_command_opens_the_form_on_the_maps_layers()
        ' The flag is set directly instead of going through Registration, then RefreshItems lets
        ' the command pick it up.
        frmSDSS.Licensed = True
        ArcMap.Host.RefreshItems()
        Assert.True(toolbar.Items(0).Enabled)
        Assert.Empty(Answering(Sub() toolbar.Items(0).PerformClick()))
        ' Single requires exactly one frmSDSS to be open after the click.
        Dim form = Application.OpenForms.OfType(Of frmSDSS)().Single()
        Assert.Equal({"homes"}, form.cboLayers.Items.Cast(Of cboItem)().Select(Function(i) i.name))
    End Sub

End Class
