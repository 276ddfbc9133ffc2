Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("DBAgentConfig"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Partial Public Class DBAgentConfig
    Inherits Global.System.Data.DataSet
    
    Private tableAgentConfigs As AgentConfigsDataTable
    
    Private tableSourceDatabases As SourceDatabasesDataTable
    
    Private tableServiceConfigs As ServiceConfigsDataTable
    
    Private tableAgentConnections As AgentConnectionsDataTable
    
    Private tableNetAdapters As NetAdaptersDataTable
    
    Private relationFK_ServiceConfigs_AgentConfigs As Global.System.Data.DataRelation
    
    Private relationFK_SourceDatabases_ServiceConfigs As Global.System.Data.DataRelation
    
    Private relationFK_ServiceConfigs_AgentConnections2 As Global.System.Data.DataRelation
    
    Private relationFK_AgentConfigs_AgentConnections1 As Global.System.Data.DataRelation
    
    Private relationFK_ServiceConfigs_AgentConnections As Global.System.Data.DataRelation
    
    Private relationFK_ServiceConfigs_AgentConnections1 As Global.System.Data.DataRelation
    
    Private relationFK_ServiceConfigs_NetAdapters As Global.System.Data.DataRelation
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("AgentConfigs")) Is Nothing) Then
                MyBase.Tables.Add(New AgentConfigsDataTable(ds.Tables("AgentConfigs")))
            End If
            If (Not (ds.Tables("SourceDatabases")) Is Nothing) Then
                MyBase.Tables.Add(New SourceDatabasesDataTable(ds.Tables("SourceDatabases")))
            End If
            If (Not (ds.Tables("ServiceConfigs")) Is Nothing) Then
                MyBase.Tables.Add(New ServiceConfigsDataTable(ds.Tables("ServiceConfigs")))
            End If
            If (Not (ds.Tables("AgentConnections")) Is Nothing) Then
                MyBase.Tables.Add(New AgentConnectionsDataTable(ds.Tables("AgentConnections")))
            End If
            If (Not (ds.Tables("NetAdapters")) Is Nothing) Then
                MyBase.Tables.Add(New NetAdaptersDataTable(ds.Tables("NetAdapters")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AgentConfigs() As AgentConfigsDataTable
        Get
            Return Me.tableAgentConfigs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SourceDatabases() As SourceDatabasesDataTable
        Get
            Return Me.tableSourceDatabases
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ServiceConfigs() As ServiceConfigsDataTable
        Get
            Return Me.tableServiceConfigs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AgentConnections() As AgentConnectionsDataTable
        Get
            Return Me.tableAgentConnections
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property NetAdapters() As NetAdaptersDataTable
        Get
            Return Me.tableNetAdapters
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As DBAgentConfig = CType(MyBase.Clone,DBAgentConfig)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("AgentConfigs")) Is Nothing) Then
                MyBase.Tables.Add(New AgentConfigsDataTable(ds.Tables("AgentConfigs")))
            End If
            If (Not (ds.Tables("SourceDatabases")) Is Nothing) Then
                MyBase.Tables.Add(New SourceDatabasesDataTable(ds.Tables("SourceDatabases")))
            End If
            If (Not (ds.Tables("ServiceConfigs")) Is Nothing) Then
                MyBase.Tables.Add(New ServiceConfigsDataTable(ds.Tables("ServiceConfigs")))
            End If
            If (Not (ds.Tables("AgentConnections")) Is Nothing) Then
                MyBase.Tables.Add(New AgentConnectionsDataTable(ds.Tables("AgentConnections")))
            End If
            If (Not (ds.Tables("NetAdapters")) Is Nothing) Then
                MyBase.Tables.Add(New NetAdaptersDataTable(ds.Tables("NetAdapters")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableAgentConfigs = CType(MyBase.Tables("AgentConfigs"),AgentConfigsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAgentConfigs) Is Nothing) Then
                Me.tableAgentConfigs.InitVars
            End If
        End If
        Me.tableSourceDatabases = CType(MyBase.Tables("SourceDatabases"),SourceDatabasesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSourceDatabases) Is Nothing) Then
                Me.tableSourceDatabases.InitVars
            End If
        End If
        Me.tableServiceConfigs = CType(MyBase.Tables("ServiceConfigs"),ServiceConfigsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableServiceConfigs) Is Nothing) Then
                Me.tableServiceConfigs.InitVars
            End If
        End If
        Me.tableAgentConnections = CType(MyBase.Tables("AgentConnections"),AgentConnectionsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAgentConnections) Is Nothing) Then
                Me.tableAgentConnections.InitVars
            End If
        End If
        Me.tableNetAdapters = CType(MyBase.Tables("NetAdapters"),NetAdaptersDataTable)
        If (initTable = true) Then
            If (Not (Me.tableNetAdapters) Is Nothing) Then
                Me.tableNetAdapters.InitVars
            End If
        End If
        Me.relationFK_ServiceConfigs_AgentConfigs = Me.Relations("FK_ServiceConfigs_AgentConfigs")
        Me.relationFK_SourceDatabases_ServiceConfigs = Me.Relations("FK_SourceDatabases_ServiceConfigs")
        Me.relationFK_ServiceConfigs_AgentConnections2 = Me.Relations("FK_ServiceConfigs_AgentConnections2")
        Me.relationFK_AgentConfigs_AgentConnections1 = Me.Relations("FK_AgentConfigs_AgentConnections1")
        Me.relationFK_ServiceConfigs_AgentConnections = Me.Relations("FK_ServiceConfigs_AgentConnections")
        Me.relationFK_ServiceConfigs_AgentConnections1 = Me.Relations("FK_ServiceConfigs_AgentConnections1")
        Me.relationFK_ServiceConfigs_NetAdapters = Me.Relations("FK_ServiceConfigs_NetAdapters")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "DBAgentConfig"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/DBAgentConfig.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableAgentConfigs = New AgentConfigsDataTable()
        MyBase.Tables.Add(Me.tableAgentConfigs)
        Me.tableSourceDatabases = New SourceDatabasesDataTable()
        MyBase.Tables.Add(Me.tableSourceDatabases)
        Me.tableServiceConfigs = New ServiceConfigsDataTable()
        MyBase.Tables.Add(Me.tableServiceConfigs)
        Me.tableAgentConnections = New AgentConnectionsDataTable()
        MyBase.Tables.Add(Me.tableAgentConnections)
        Me.tableNetAdapters = New NetAdaptersDataTable()
        MyBase.Tables.Add(Me.tableNetAdapters)
        Dim fkc As Global.System.Data.ForeignKeyConstraint
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_ServiceConfigs_AgentConfigs", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConfigs.ServiceConfigIdColumn})
        Me.tableAgentConfigs.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_SourceDatabases_ServiceConfigs", New Global.System.Data.DataColumn() {Me.tableSourceDatabases.DBGUIDColumn}, New Global.System.Data.DataColumn() {Me.tableServiceConfigs.DBGUIDColumn})
        Me.tableServiceConfigs.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_ServiceConfigs_AgentConnections2", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.RouteServiceConfigIdColumn})
        Me.tableAgentConnections.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_AgentConfigs_AgentConnections1", New Global.System.Data.DataColumn() {Me.tableAgentConfigs.AgentConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.RouteAgentConfigIdColumn})
        Me.tableAgentConnections.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_ServiceConfigs_AgentConnections", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.SourceServiceConfigIdColumn})
        Me.tableAgentConnections.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_ServiceConfigs_AgentConnections1", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.DestServiceConfigIdColumn})
        Me.tableAgentConnections.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.Cascade
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        fkc = New Global.System.Data.ForeignKeyConstraint("FK_ServiceConfigs_NetAdapters", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableNetAdapters.ServiceConfigIdColumn})
        Me.tableNetAdapters.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        Me.relationFK_ServiceConfigs_AgentConfigs = New Global.System.Data.DataRelation("FK_ServiceConfigs_AgentConfigs", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConfigs.ServiceConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_ServiceConfigs_AgentConfigs)
        Me.relationFK_SourceDatabases_ServiceConfigs = New Global.System.Data.DataRelation("FK_SourceDatabases_ServiceConfigs", New Global.System.Data.DataColumn() {Me.tableSourceDatabases.DBGUIDColumn}, New Global.System.Data.DataColumn() {Me.tableServiceConfigs.DBGUIDColumn}, false)
        Me.Relations.Add(Me.relationFK_SourceDatabases_ServiceConfigs)
        Me.relationFK_ServiceConfigs_AgentConnections2 = New Global.System.Data.DataRelation("FK_ServiceConfigs_AgentConnections2", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.RouteServiceConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_ServiceConfigs_AgentConnections2)
        Me.relationFK_AgentConfigs_AgentConnections1 = New Global.System.Data.DataRelation("FK_AgentConfigs_AgentConnections1", New Global.System.Data.DataColumn() {Me.tableAgentConfigs.AgentConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.RouteAgentConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_AgentConfigs_AgentConnections1)
        Me.relationFK_ServiceConfigs_AgentConnections = New Global.System.Data.DataRelation("FK_ServiceConfigs_AgentConnections", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.SourceServiceConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_ServiceConfigs_AgentConnections)
        Me.relationFK_ServiceConfigs_AgentConnections1 = New Global.System.Data.DataRelation("FK_ServiceConfigs_AgentConnections1", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableAgentConnections.DestServiceConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_ServiceConfigs_AgentConnections1)
        Me.relationFK_ServiceConfigs_NetAdapters = New Global.System.Data.DataRelation("FK_ServiceConfigs_NetAdapters", New Global.System.Data.DataColumn() {Me.tableServiceConfigs.ServiceConfigIdColumn}, New Global.System.Data.DataColumn() {Me.tableNetAdapters.ServiceConfigIdColumn}, false)
        Me.Relations.Add(Me.relationFK_ServiceConfigs_NetAdapters)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Function ShouldSerializeAgentConfigs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Function ShouldSerializeSourceDatabases() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Function ShouldSerializeServiceConfigs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Function ShouldSerializeAgentConnections() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Function ShouldSerializeNetAdapters() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As DBAgentConfig = New DBAgentConfig()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class AgentConfigsDataTable
        Inherits Global.System.Data.TypedTableBase(Of AgentConfigsRow)
        
        Private columnAgentConfigId As Global.System.Data.DataColumn
        
        Private columnServiceConfigId As Global.System.Data.DataColumn
        
        Private columnAccessName As Global.System.Data.DataColumn
        
        Private columnPortNumber As Global.System.Data.DataColumn
        
        Private columnBindingType As Global.System.Data.DataColumn
        
        Private columnEncryptionType As Global.System.Data.DataColumn
        
        Private columnFlags As Global.System.Data.DataColumn
        
        Private columnAlterDate As Global.System.Data.DataColumn
        
        Private columnAlterUser As Global.System.Data.DataColumn
        
        Private columnLimitBytesPerMS As Global.System.Data.DataColumn
        
        Private columnLimitPercentOfNet As Global.System.Data.DataColumn
        
        Private columnTimeoutSeconds As Global.System.Data.DataColumn
        
        Private columnProductId As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AgentConfigs"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property AgentConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAgentConfigId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property ServiceConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnServiceConfigId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property AccessNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAccessName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property PortNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPortNumber
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property BindingTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBindingType
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event AgentConfigsRowChanging As AgentConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event AgentConfigsRowChanged As AgentConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event AgentConfigsRowDeleting As AgentConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event AgentConfigsRowDeleted As AgentConfigsRowChangeEventHandler
        
    End Class
    
End Class
