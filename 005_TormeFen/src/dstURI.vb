' Defines a strongly typed DataSet with one table, UR, holding an auto-numbered ID key, a URI
' string and a D integer. dstURI builds that table on construction and rebuilds it during
' deserialization and XML reads. InitVars then rebinds the cached table and column fields.
' URDataTable offers typed row creation, lookup by ID and row events. URRow reads and writes
' through its table's cached DataColumn references, and URRowChangeEvent carries a row and action
' to handlers. The cached fields must be refreshed after cloning, rebuilding or removal from the
' collections, which is why Clone, the read paths and SchemaChanged all call InitVars.
Imports System.Data

<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.ToolboxItem(True)> _
Public Class dstURI
    Inherits DataSet

    ''' <summary>
    ''' This stays Nothing when the Tables collection holds no table named UR, for example after a
    ''' schema without one has been read.
    ''' </summary>
    Private tableUR As URDataTable 
    Public Sub New()
        MyBase.New()
        InitClass()
        Dim schemaChangedHandler As System.ComponentModel.CollectionChangeEventHandler = AddressOf SchemaChanged
        AddHandler Tables.CollectionChanged, schemaChangedHandler
        AddHandler Relations.CollectionChanged, schemaChangedHandler
    End Sub
    ''' <summary>
    ''' When the info carries an XmlSchema string, the table structure is rebuilt from that schema.
    ''' Otherwise the default layout from InitClass is used. Either way, GetSerializationData loads
    ''' the serialized content afterwards.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New()
        Dim strSchema As String = CStr(info.GetValue("XmlSchema", GetType(System.String)))
        If Not (strSchema Is Nothing) Then
            Dim ds As DataSet = New DataSet
            ds.ReadXmlSchema(New System.Xml.XmlTextReader(New System.IO.StringReader(strSchema)))
            If Not (ds.Tables("UR") Is Nothing) Then
                ' The wrapping constructor copies only table-level settings, not columns. The
                ' columns arrive through the Merge below, with MissingSchemaAction.Add, which is
                ' why InitVars must run after the Merge.
                Tables.Add(New URDataTable(ds.Tables("UR")))
            End If
            DataSetName = ds.DataSetName
            Prefix = ds.Prefix
            [Namespace] = ds.Namespace
            Locale = ds.Locale
            CaseSensitive = ds.CaseSensitive
            EnforceConstraints = ds.EnforceConstraints
            Merge(ds, False, System.Data.MissingSchemaAction.Add)
            InitVars()
        Else
            InitClass()
        End If
        GetSerializationData(info, context)
        Dim schemaChangedHandler1 As System.ComponentModel.CollectionChangeEventHandler = AddressOf SchemaChanged
        AddHandler Tables.CollectionChanged, schemaChangedHandler1
        AddHandler Relations.CollectionChanged, schemaChangedHandler1
    End Sub 
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property UR() As URDataTable
        Get
            Return Me.tableUR
        End Get
    End Property
    Public Overrides Function Clone() As DataSet
        Dim cln As dstURI = CType(MyBase.Clone, dstURI)
        ' Rebinding makes the copy's UR property and column fields point at the copy's own table,
        ' not at nothing.
        cln.InitVars()
        Return cln
    End Function
    Protected Overrides Function ShouldSerializeTables() As Boolean
        ' Returning False keeps the Tables and Relations collections from being persisted as
        ' properties; the structure comes from InitClass or the schema instead.
        Return False
    End Function
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return False
    End Function
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As System.Xml.XmlReader)
        ' Reset empties the dataset first, so the read replaces the current tables instead of
        ' adding beside them.
        Reset()
        Dim ds As DataSet = New DataSet
        ds.ReadXml(reader)
        If Not (ds.Tables("UR") Is Nothing) Then
            Tables.Add(New URDataTable(ds.Tables("UR")))
        End If
        DataSetName = ds.DataSetName
        Prefix = ds.Prefix
        [Namespace] = ds.Namespace
        Locale = ds.Locale
        CaseSensitive = ds.CaseSensitive
        EnforceConstraints = ds.EnforceConstraints
        Merge(ds, False, System.Data.MissingSchemaAction.Add)
        InitVars()
    End Sub
    Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
        Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream
        WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
        ' Rewinding is required because WriteXmlSchema leaves the stream at its end, where the
        ' reader would find nothing.
        stream.Position = 0
        Return System.Xml.Schema.XmlSchema.Read(New System.Xml.XmlTextReader(stream), Nothing)
    End Function
    Friend Sub InitVars()
        ' When no UR table exists, Tables returns Nothing, and the guard below skips rebinding the
        ' columns.
        Me.tableUR = CType(Tables("UR"), URDataTable)
        If Not (Me.tableUR Is Nothing) Then
            Me.tableUR.InitVars()
        End If
    End Sub
    Private Sub InitClass()
        DataSetName = "dstURI"
        Prefix = ""
        [Namespace] = "http://www.tempuri.org/DataSet1.xsd"
        ' A fixed en-US culture makes sorting and comparisons independent of the machine's current
        ' culture.
        Locale = New System.Globalization.CultureInfo("en-US")
        CaseSensitive = False
        ' Enforcing constraints makes the unique ID key from URDataTable.InitClass apply to every
        ' insert.
        EnforceConstraints = True
        Me.tableUR = New URDataTable
        Tables.Add(Me.tableUR)
    End Sub
    Private Function ShouldSerializeUR() As Boolean
        Return False
    End Function
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
        ' Only removals trigger rebinding. After UR is removed, tableUR becomes Nothing. Additions
        ' are handled by the constructors and read paths, which call InitVars themselves.
        If (e.Action = System.ComponentModel.CollectionChangeAction.Remove) Then
            InitVars()
        End If
    End Sub

    Public Delegate Sub URRowChangeEventHandler(ByVal sender As Object, ByVal e As URRowChangeEvent)

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class URDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' The column references are cached so URRow accessors avoid name lookups. InitClass sets
        ''' them for new tables, and InitVars sets them for tables built from existing ones.
        ''' </summary>
        Private columnID As DataColumn

        Private columnURI As DataColumn

        Private columnD As DataColumn
        Public Event URRowDeleting As URRowChangeEventHandler

        Friend Sub New()
            MyBase.New("UR")
            InitClass()
        End Sub

        Public Event URRowDeleted As URRowChangeEventHandler

        Friend Sub New(ByVal table As DataTable)
            MyBase.New(table.TableName)
            ' Each setting is copied only where it differs from the source's dataset, so otherwise
            ' the table inherits it from the dataset it joins. The source must belong to a
            ' DataSet.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                [Namespace] = table.Namespace
            End If
            Prefix = table.Prefix
            MinimumCapacity = table.MinimumCapacity
            DisplayExpression = table.DisplayExpression
        End Sub

        Public Event URRowChanging As URRowChangeEventHandler

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Event URRowChanged As URRowChangeEventHandler


        Friend ReadOnly Property IDColumn() As DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Friend ReadOnly Property URIColumn() As DataColumn
            Get
                Return Me.columnURI
            End Get
        End Property

        Friend ReadOnly Property DColumn() As DataColumn
            Get
                Return Me.columnD
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As URRow
            Get
                Return CType(Me.Rows(index), URRow)
            End Get
        End Property

        Public Sub AddURRow(ByVal row As URRow)
            Me.Rows.Add(row)
        End Sub

        Public Function AddURRow(ByVal URI As String, ByVal D As Integer) As URRow
            Dim rowURRow As URRow = CType(NewRow(), URRow)
            ' Passing Nothing for ID lets AutoIncrement assign it. With the default seed 0 and
            ' step 1, the first row added gets ID 0 and the next gets 1.
            rowURRow.ItemArray = New Object(){Nothing, URI, D}
            Me.Rows.Add(rowURRow)
            Return rowURRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As URRow
            ' Rows.Find searches on the primary key set up in InitClass and returns Nothing when
            ' no row has that ID, so the cast yields Nothing.
            Return CType(Me.Rows.Find(New Object(){ID}), URRow)
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        Public Overrides Function Clone() As DataTable
            Dim cln As URDataTable = CType(MyBase.Clone, URDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As DataTable
            ' The base Clone creates its copy through this method, so the cast to URDataTable in
            ' Clone succeeds.
            Return New URDataTable
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnURI = MyBase.Columns("URI")
            Me.columnD = MyBase.Columns("D")
        End Sub

        Private Sub InitClass()
            Me.columnID = New DataColumn("ID", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnURI = New DataColumn("URI", GetType(System.String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnURI)
            Me.columnD = New DataColumn("D", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnD)
            ' Passing True as isPrimaryKey makes ID the table's primary key, which FindByID
            ' depends on.
            Me.Constraints.Add(New UniqueConstraint("Constraint1", New DataColumn() {Me.columnID}, True))
            Me.columnID.AutoIncrement = True
            Me.columnID.AllowDBNull = False
            ' Once a row is in the table, assigning through URRow.ID fails because the column is
            ' read-only.
            Me.columnID.ReadOnly = True
            Me.columnID.Unique = True
        End Sub

        Public Function NewURRow() As URRow
            Return CType(Me.NewRow(), URRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' Because of this override, NewRow yields URRow instances, so the casts in NewURRow,
            ' AddURRow and Item succeed.
            Return New URRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(URRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            ' The base handler runs first, so the standard DataTable events fire before the typed
            ' one. The null check skips building the event arguments when no handler is attached.
            MyBase.OnRowChanged(e)
            If (Not (Me.URRowChangedEvent) Is Nothing) Then
                RaiseEvent URRowChanged(Me, New URRowChangeEvent(CType(e.Row, URRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.URRowChangingEvent) Is Nothing) Then
                RaiseEvent URRowChanging(Me, New URRowChangeEvent(CType(e.Row, URRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            ' The deletion events follow the same pattern: the base call first, then the typed
            ' event only when someone listens.
            MyBase.OnRowDeleted(e)
            If (Not (Me.URRowDeletedEvent) Is Nothing) Then
                RaiseEvent URRowDeleted(Me, New URRowChangeEvent(CType(e.Row, URRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.URRowDeletingEvent) Is Nothing) Then
                RaiseEvent URRowDeleting(Me, New URRowChangeEvent(CType(e.Row, URRow), e.Action))
            End If
        End Sub


        Public Sub RemoveURRow(ByVal row As URRow)
            ' Rows.Remove takes the row out of the collection entirely instead of leaving it
            ' marked as deleted.
            Me.Rows.Remove(row)
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class URRow
        Inherits DataRow

        Private tableUR As URDataTable

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            ' The owning table is cached at construction so the property accessors can reach its
            ' column fields.
            Me.tableUR = CType(Me.Table, URDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                ' ID has no DBNull guard because its column rejects nulls and auto-increment fills
                ' it when the row is created.
                Return CInt(Me(Me.tableUR.IDColumn))
            End Get
            Set(ByVal Value As Integer)
                Me(Me.tableUR.IDColumn) = Value
            End Set
        End Property

        Public Property URI() As String
            Get
                Try
                    ' Converting DBNull to a string raises InvalidCastException, which is rethrown
                    ' as StrongTypingException. Callers should check IsURINull first to avoid it.
                    Return CStr(Me(Me.tableUR.URIColumn))
                Catch e As InvalidCastException
                    Throw New StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set(ByVal Value As String)
                Me(Me.tableUR.URIColumn) = Value
            End Set
        End Property

        Public Property D() As Integer
            Get
                Try
                    ' Reading a null D likewise raises StrongTypingException, so IsDNull is the
                    ' way to test for that case.
                    Return CInt(Me(Me.tableUR.DColumn))
                Catch e As InvalidCastException
                    Throw New StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set(ByVal Value As Integer)
                Me(Me.tableUR.DColumn) = Value
            End Set
        End Property

        Public Function IsURINull() As Boolean
            Return Me.IsNull(Me.tableUR.URIColumn)
        End Function

        Public Sub SetURINull()
            ' DBNull.Value, not Nothing, is what marks the column as null for IsNull.
            Me(Me.tableUR.URIColumn) = System.Convert.DBNull
        End Sub

        Public Function IsDNull() As Boolean
            Return Me.IsNull(Me.tableUR.DColumn)
        End Function

        Public Sub SetDNull()
            Me(Me.tableUR.DColumn) = System.Convert.DBNull
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Class URRowChangeEvent
        Inherits EventArgs

        ''' <summary>
        ''' The row and action are set once in the constructor and exposed only through read-only
        ''' properties.
        ''' </summary>
        Private eventRow As URRow
        Private eventAction As DataRowAction

        Public Sub New(ByVal row As URRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As URRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
