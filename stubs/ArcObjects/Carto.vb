' Stand-in for ArcObjects: Carto. A map of feature layers and standalone tables, each with its
' selection set. Joins are out of scope: a display table is the table itself.
Imports ESRI.ArcGIS.Geodatabase

Namespace Carto

    ''' <summary>
    ''' This ILayer holds only Name, while the ArcObjects ILayer also has members such as Visible
    ''' and MinimumScale.
    ''' </summary>
    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet As ISelectionSet
    End Interface

    Public Interface ITableSelection
        Property SelectionSet As ISelectionSet
    End Interface

    Public Interface IDisplayTable
        ReadOnly Property DisplayTable As ITable
        ReadOnly Property DisplaySelectionSet As ISelectionSet
    End Interface

    Public Interface IStandaloneTable
        Property Name As String
        Property Table As ITable
    End Interface

    ''' <summary>
    ''' The ArcObjects collection also has RemoveStandaloneTable and RemoveAllStandaloneTables,
    ''' which this stub lacks.
    ''' </summary>
    Public Interface IStandaloneTableCollection
        ReadOnly Property StandaloneTableCount As Integer
        ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable
        Sub AddStandaloneTable(ByVal Table As IStandaloneTable)
    End Interface

    ''' <summary>
    ''' This IMap has only the layer count, the indexer and AddLayer, while the ArcObjects IMap also
    ''' has members such as Name, DeleteLayer and ClearLayers.
    ''' </summary>
    Public Interface IMap
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        Sub AddLayer(ByVal Layer As ILayer)
    End Interface

    Public Class Map
        Implements IMap, IStandaloneTableCollection
        Private ReadOnly layers As New List(Of ILayer)
        Private ReadOnly tables As New List(Of IStandaloneTable)
        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return layers.Count
            End Get
        End Property
        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return layers(Index)
            End Get
        End Property
        Public Sub AddLayer(ByVal Layer As ILayer) Implements IMap.AddLayer
            layers.Add(Layer)
        End Sub
        Public ReadOnly Property StandaloneTableCount As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return tables.Count
            End Get
        End Property
        Public ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Return tables(Index)
            End Get
        End Property
        Public Sub AddStandaloneTable(ByVal Table As IStandaloneTable) Implements IStandaloneTableCollection.AddStandaloneTable
            tables.Add(Table)
        End Sub
    End Class

    Public Class FeatureLayer
        Implements IFeatureLayer, IFeatureSelection, IDisplayTable
        Private m_class As IFeatureClass
        Public Property Name As String Implements ILayer.Name
        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(ByVal value As IFeatureClass)
                m_class = value
                SelectionSet = New SelectionSet(CType(value, ITable))
            End Set
        End Property
        Public ReadOnly Property DisplayTable As ITable Implements IDisplayTable.DisplayTable
            Get
                Return CType(m_class, ITable)
            End Get
        End Property
        Public ReadOnly Property DisplaySelectionSet As ISelectionSet Implements IDisplayTable.DisplaySelectionSet
            Get
                Return SelectionSet
            End Get
        End Property
    End Class

    ''' <summary>A table in the map; as in ArcMap, it can be used as the table it shows.</summary>
    Public Class StandaloneTable
        Implements IStandaloneTable, ITableSelection, IDisplayTable, ITable
        Private m_table As ITable
        Public Property Name As String Implements IStandaloneTable.Name
        Public Property SelectionSet As ISelectionSet Implements ITableSelection.SelectionSet
        Public Property Table As ITable Implements IStandaloneTable.Table
            Get
                Return m_table
            End Get
            Set(ByVal value As ITable)
                m_table = value
                SelectionSet = New SelectionSet(value)
            End Set
        End Property
        Public ReadOnly Property DisplayTable As ITable Implements IDisplayTable.DisplayTable
            Get
                Return m_table
            End Get
        End Property
        Public ReadOnly Property DisplaySelectionSet As ISelectionSet Implements IDisplayTable.DisplaySelectionSet
            Get
                Return SelectionSet
            End Get
        End Property
        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_table.Fields
            End Get
        End Property
        Public Function FindField(ByVal Name As String) As Integer Implements IClass.FindField
            Return m_table.FindField(Name)
        End Function
        Public ReadOnly Property HasOID As Boolean Implements IClass.HasOID
            Get
                Return m_table.HasOID
            End Get
        End Property
        Public ReadOnly Property OIDFieldName As String Implements IClass.OIDFieldName
            Get
                Return m_table.OIDFieldName
            End Get
        End Property
        Public Function RowCount(ByVal QueryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return m_table.RowCount(QueryFilter)
        End Function
        Public Function GetRow(ByVal OID As Integer) As IRow Implements ITable.GetRow
            Return m_table.GetRow(OID)
        End Function
        Public Function Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor Implements ITable.Search
            Return m_table.Search(QueryFilter, Recycling)
        End Function
    End Class

End Namespace
