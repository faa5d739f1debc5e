' Stand-in for ArcObjects: SystemUI, Framework, ArcMapUI and the ADF base classes and component
' categories. The host (stubs/ArcMap) creates the items and fills the command bars.

Namespace SystemUI

    Public Interface ICommand
        ReadOnly Property Caption As String
        ReadOnly Property Tooltip As String
        ReadOnly Property Enabled As Boolean
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
    End Interface

    Public Interface IItemDef
        Property ID As String
        Property Group As Boolean
    End Interface

    ''' <summary>The items of a menu or toolbar, in the order they were added.</summary>
    Public Interface IMenuDef
        ReadOnly Property Caption As String
        ReadOnly Property ItemCount As Integer
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
    End Interface

End Namespace

Namespace Framework

    Public Interface ICommandItem
        Property Caption As String
        ReadOnly Property Command As SystemUI.ICommand
    End Interface

    Public Interface ICommandBars
        Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface IApplication
        ReadOnly Property Document As IDocument
    End Interface

    ''' <summary>A command, menu or toolbar as the host shows it.</summary>
    Public Class CommandItem
        Implements ICommandItem
        Private m_caption As String
        Public ReadOnly Property Item As Object
        Public Sub New(ByVal item As Object)
            Me.Item = item
            If TypeOf item Is SystemUI.IMenuDef Then m_caption = CType(item, SystemUI.IMenuDef).Caption
        End Sub
        Public Property Caption As String Implements ICommandItem.Caption
            Get
                Return If(m_caption, Command.Caption)
            End Get
            Set(ByVal value As String)
                m_caption = value
            End Set
        End Property
        Public ReadOnly Property Command As SystemUI.ICommand Implements ICommandItem.Command
            Get
                Return TryCast(Item, SystemUI.ICommand)
            End Get
        End Property
    End Class

    Public Class CommandBars
        Implements ICommandBars
        ''' <summary>The items the host created, by class GUID.</summary>
        Public ReadOnly Items As New Dictionary(Of Guid, CommandItem)
        ''' <summary>
        ''' Finds only items the host has already created, and ignores noRecurse and noCreate; in
        ''' ArcMap, Find creates the command when it is missing unless noCreate is True.
        ''' </summary>
        Public Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
            Dim item As CommandItem = Nothing
            Items.TryGetValue(New Guid(CStr(CType(identifier, esriSystem.UID).Value)), item)
            Return item
        End Function
    End Class

End Namespace

Namespace ArcMapUI

    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As Carto.IMap
    End Interface

    Public Class MxDocument
        Implements Framework.IDocument, IMxDocument
        Public ReadOnly Property CommandBars As Framework.ICommandBars = New Framework.CommandBars() Implements Framework.IDocument.CommandBars
        Public ReadOnly Property FocusMap As Carto.IMap = New Carto.Map() Implements IMxDocument.FocusMap
    End Class

    Public Class MxApplication
        Implements Framework.IApplication, IMxApplication
        Public ReadOnly Property Document As Framework.IDocument = New MxDocument() Implements Framework.IApplication.Document
    End Class

    Public Interface ITableWindow
        Function FindViaTable(ByVal pTable As Geodatabase.ITable, ByVal bOnlyVisible As Boolean) As ITableWindow
        ReadOnly Property Table As Geodatabase.ITable
        ReadOnly Property SelectionSet As Geodatabase.ISelectionSet
    End Interface

    ''' <summary>The stand-in opens no table windows, so none is ever found.</summary>
    Public Class TableWindow
        Implements ITableWindow
        Public Function FindViaTable(ByVal pTable As Geodatabase.ITable, ByVal bOnlyVisible As Boolean) As ITableWindow Implements ITableWindow.FindViaTable
            Return Nothing
        End Function
        Public ReadOnly Property Table As Geodatabase.ITable Implements ITableWindow.Table
        Public ReadOnly Property SelectionSet As Geodatabase.ISelectionSet Implements ITableWindow.SelectionSet
    End Class

End Namespace

Namespace ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Implements SystemUI.ICommand
        Protected m_caption As String
        Protected m_category As String
        Protected m_message As String
        Protected m_name As String
        Protected m_toolTip As String
        Protected m_enabled As Boolean = True
        Public Overridable ReadOnly Property Caption As String Implements SystemUI.ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Tooltip As String Implements SystemUI.ICommand.Tooltip
            Get
                Return m_toolTip
            End Get
        End Property
        Public Overridable ReadOnly Property Enabled As Boolean Implements SystemUI.ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property
        Public MustOverride Sub OnCreate(ByVal hook As Object) Implements SystemUI.ICommand.OnCreate
        Public Overridable Sub OnClick() Implements SystemUI.ICommand.OnClick
        End Sub
    End Class

    Public Class ItemDef
        Implements SystemUI.IItemDef
        Public Property ID As String Implements SystemUI.IItemDef.ID
        Public Property Group As Boolean Implements SystemUI.IItemDef.Group
    End Class

    ''' <summary>What BaseMenu and BaseToolbar share: their items, each starting a group or not.</summary>
    Public MustInherit Class BaseCommandBar
        Implements SystemUI.IMenuDef
        Private ReadOnly items As New List(Of ItemDef)
        Private newGroup As Boolean
        Public MustOverride ReadOnly Property Caption As String Implements SystemUI.IMenuDef.Caption
        Public MustOverride ReadOnly Property Name As String
        Protected Sub AddItem(ByVal itemID As String)
            items.Add(New ItemDef With {.ID = itemID, .Group = newGroup})
            newGroup = False
        End Sub
        Protected Sub BeginGroup()
            newGroup = True
        End Sub
        Public ReadOnly Property ItemCount As Integer Implements SystemUI.IMenuDef.ItemCount
            Get
                Return items.Count
            End Get
        End Property
        Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As SystemUI.IItemDef) Implements SystemUI.IMenuDef.GetItemInfo
            itemDef.ID = items(pos).ID
            itemDef.Group = items(pos).Group
        End Sub
    End Class

    Public MustInherit Class BaseMenu
        Inherits BaseCommandBar
        Protected m_barCaption As String
        Public Overrides ReadOnly Property Caption As String
            Get
                Return m_barCaption
            End Get
        End Property
    End Class

    Public MustInherit Class BaseToolbar
        Inherits BaseCommandBar
    End Class

End Namespace

Namespace ADF.CATIDs

    ''' <summary>The stand-in's component category registry, in place of the Windows registry.</summary>
    Public Module ComponentCategories
        Public ReadOnly Registered As New Dictionary(Of String, List(Of String))
        Friend Sub Register(ByVal category As String, ByVal regKey As String)
            If Not Registered.ContainsKey(category) Then Registered(category) = New List(Of String)
            If Not Registered(category).Contains(regKey) Then Registered(category).Add(regKey)
        End Sub
        Friend Sub Unregister(ByVal category As String, ByVal regKey As String)
            If Registered.ContainsKey(category) Then Registered(category).Remove(regKey)
        End Sub
    End Module

    Public NotInheritable Class MxCommands
        Public Shared Sub Register(ByVal regKey As String)
            ComponentCategories.Register(NameOf(MxCommands), regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            ComponentCategories.Unregister(NameOf(MxCommands), regKey)
        End Sub
    End Class

    Public NotInheritable Class MxCommandBars
        Public Shared Sub Register(ByVal regKey As String)
            ComponentCategories.Register(NameOf(MxCommandBars), regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            ComponentCategories.Unregister(NameOf(MxCommandBars), regKey)
        End Sub
    End Class

End Namespace
