' Stand-in for ArcMap: registers the plug-in as regasm does, shows each registered toolbar in a
' window, creates its commands and menus by class GUID, and puts the CSV files named on the command
' line in the map (FILE.csv a feature layer, --table FILE.csv a standalone table, FILE.csv#2,5 with
' the rows whose OBJECTID is 2 and 5 selected).
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI

Public Module Host

    Public Application As MxApplication
    Private ReadOnly shown As New Dictionary(Of ToolStripItem, CommandItem)
    Private ReadOnly windows As New Dictionary(Of Form, CommandItem)
    Private pluginTypes As Type()

    Public Sub Main(ByVal args As String())
        Dim toolbars = Start(args)
        AddHandler System.Windows.Forms.Application.Idle, Sub() RefreshItems()
        For Each toolbar In toolbars.Skip(1)
            toolbar.Show()
        Next
        System.Windows.Forms.Application.Run(toolbars.First())
    End Sub

    ''' <summary>Registers the plug-in, fills the map and makes a window for each registered toolbar.</summary>
    Public Function Start(ByVal args As String()) As List(Of Form)
        Application = New MxApplication()
        shown.Clear()
        windows.Clear()
        pluginTypes = Assembly.Load("SortViz.UI").GetExportedTypes()
        For Each t In pluginTypes
            Dim register = t.GetMethods().FirstOrDefault(Function(m) m.IsDefined(GetType(ComRegisterFunctionAttribute), False))
            If register IsNot Nothing Then register.Invoke(Nothing, {t})
        Next
        AddToMap(args)
        Dim toolbars As New List(Of Form)
        For Each key In ComponentCategories.Registered(NameOf(MxCommandBars))
            ' Only the toolbars are made here: a menu is made when a bar that holds it is built.
            Dim guid As New Guid(key.Substring(key.LastIndexOf("\"c) + 1))
            If Not pluginTypes.Any(Function(t) t.GUID = guid AndAlso t.IsSubclassOf(GetType(BaseToolbar))) Then Continue For
            Dim item = Create(guid.ToString())
            If item Is Nothing Then Continue For
            Dim strip As New ToolStrip()
            AddItems(strip.Items, CType(item.Item, IMenuDef), False)
            Dim window As New Form With {.Width = 360, .Height = 80}
            window.Controls.Add(strip)
            toolbars.Add(window)
            windows(window) = item
        Next
        RefreshItems()
        Return toolbars
    End Function

    Private Sub AddToMap(ByVal args As String())
        Dim map = CType(Application.Document, IMxDocument).FocusMap
        Dim i As Integer = 0
        Do While i < args.Length
            Dim isTable = args(i) = "--table"
            If isTable Then i += 1
            Dim parts = args(i).Split("#"c)
            Dim file = Path.GetFullPath(parts(0))
            Dim name = Path.GetFileNameWithoutExtension(file)
            Dim table = New Workspace(Path.GetDirectoryName(file)).OpenTable(name)
            Dim selection As ISelectionSet
            If isTable Then
                Dim standalone As New StandaloneTable With {.Name = name, .Table = table}
                CType(map, IStandaloneTableCollection).AddStandaloneTable(standalone)
                selection = standalone.SelectionSet
            Else
                Dim layer As New FeatureLayer With {.Name = name, .FeatureClass = CType(table, IFeatureClass)}
                map.AddLayer(layer)
                selection = layer.SelectionSet
            End If
            If parts.Length > 1 Then
                For Each oid In parts(1).Split(","c)
                    selection.Add(CInt(oid))
                Next
            End If
            i += 1
        Loop
    End Sub

    ''' <summary>The plug-in's object of that class GUID, created once; Nothing when no class carries it.</summary>
    Private Function Create(ByVal classId As String) As CommandItem
        Dim guid As New Guid(classId)
        Dim bars = CType(Application.Document.CommandBars, CommandBars)
        If Not bars.Items.ContainsKey(guid) Then
            Dim t = pluginTypes.FirstOrDefault(Function(x) x.GUID = guid AndAlso x.IsDefined(GetType(GuidAttribute), False))
            If t Is Nothing Then Return Nothing
            Dim instance = Activator.CreateInstance(t)
            If TypeOf instance Is ICommand Then CType(instance, ICommand).OnCreate(Application)
            bars.Items(guid) = New CommandItem(instance)
        End If
        Return bars.Items(guid)
    End Function

    Private Sub AddItems(ByVal items As ToolStripItemCollection, ByVal bar As IMenuDef, ByVal inMenu As Boolean)
        For pos As Integer = 0 To bar.ItemCount - 1
            Dim def As New ItemDef()
            bar.GetItemInfo(pos, def)
            Dim item = Create(def.ID)
            If item Is Nothing Then Continue For
            If def.Group Then items.Add(New ToolStripSeparator())
            Dim shownItem As ToolStripItem
            If TypeOf item.Item Is IMenuDef Then
                Dim menu = If(inMenu, New ToolStripMenuItem(), CType(New ToolStripDropDownButton(), ToolStripDropDownItem))
                AddItems(menu.DropDownItems, CType(item.Item, IMenuDef), True)
                shownItem = menu
            Else
                shownItem = If(inMenu, New ToolStripMenuItem(), CType(New ToolStripButton(), ToolStripItem))
                AddHandler shownItem.Click, Sub() item.Command.OnClick()
            End If
            items.Add(shownItem)
            shown(shownItem) = item
        Next
    End Sub

    ''' <summary>Shows each item's caption, tooltip and enabled state, as ArcMap does when idle.</summary>
    Public Sub RefreshItems()
        For Each pair In windows
            pair.Key.Text = pair.Value.Caption
        Next
        For Each pair In shown
            pair.Key.Text = pair.Value.Caption
            If pair.Value.Command IsNot Nothing Then
                pair.Key.ToolTipText = pair.Value.Command.Tooltip
                pair.Key.Enabled = pair.Value.Command.Enabled
            End If
        Next
    End Sub

End Module
