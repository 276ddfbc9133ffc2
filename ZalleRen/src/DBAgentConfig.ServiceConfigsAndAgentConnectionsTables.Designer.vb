Option Strict Off
Option Explicit On

Partial Public Class DBAgentConfig
    Inherits Global.System.Data.DataSet
    
    Partial Public Class ServiceConfigsDataTable
        Inherits Global.System.Data.TypedTableBase(Of ServiceConfigsRow)
        
        Private columnServiceConfigId As Global.System.Data.DataColumn
        
        Private columnSID As Global.System.Data.DataColumn
        
        Private columnDBGUID As Global.System.Data.DataColumn
        
        Private columnServerId As Global.System.Data.DataColumn
        
        Private columnComputerName As Global.System.Data.DataColumn
        
        Private columnTracePath As Global.System.Data.DataColumn
        
        Private columnFlags As Global.System.Data.DataColumn
        
        Private columnAlterDate As Global.System.Data.DataColumn
        
        Private columnAlterUser As Global.System.Data.DataColumn
        
        Private columnSystemLimitBytesPerMS As Global.System.Data.DataColumn
        
        Private columnSystemLimitPercentOfNet As Global.System.Data.DataColumn
        
        Private columnVersionMajor As Global.System.Data.DataColumn
        
        Private columnVersionMinor As Global.System.Data.DataColumn
        
        Private columnMaxFileCopies As Global.System.Data.DataColumn
        
        Private columnMaxDiskBusy As Global.System.Data.DataColumn
        
        Private columnCertFindType As Global.System.Data.DataColumn
        
        Private columnCertMatchValue As Global.System.Data.DataColumn
        
        Private columnAgentOptions As Global.System.Data.DataColumn
        
        Private columnSendIPAddress As Global.System.Data.DataColumn
        
        Private columnTimeoutSeconds As Global.System.Data.DataColumn
        
        Private columnDestLimitBytesPerMS As Global.System.Data.DataColumn
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event ServiceConfigsRowChanging As ServiceConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event ServiceConfigsRowChanged As ServiceConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event ServiceConfigsRowDeleting As ServiceConfigsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Event ServiceConfigsRowDeleted As ServiceConfigsRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Overloads Sub AddServiceConfigsRow(ByVal row As ServiceConfigsRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Overloads Function AddServiceConfigsRow(ByVal ServiceConfigId As System.Guid, ByVal SID As String, ByVal parentSourceDatabasesRowByFK_SourceDatabases_ServiceConfigs As SourceDatabasesRow, ByVal ServerId As Integer, ByVal ComputerName As String, ByVal TracePath As String, ByVal Flags As Integer, ByVal AlterDate As Date, ByVal AlterUser As String, ByVal SystemLimitBytesPerMS As Double, ByVal SystemLimitPercentOfNet As Double, ByVal VersionMajor As Integer, ByVal VersionMinor As Integer, ByVal MaxFileCopies As Short, ByVal MaxDiskBusy As Short, ByVal CertFindType As Integer, ByVal CertMatchValue As String, ByVal AgentOptions As Integer, ByVal SendIPAddress As String, ByVal TimeoutSeconds As Short, ByVal DestLimitBytesPerMS As Double) As ServiceConfigsRow
            Dim rowServiceConfigsRow As ServiceConfigsRow = CType(Me.NewRow,ServiceConfigsRow)
            Dim columnValuesArray() As Object = New Object() {ServiceConfigId, SID, Nothing, ServerId, ComputerName, TracePath, Flags, AlterDate, AlterUser, SystemLimitBytesPerMS, SystemLimitPercentOfNet, VersionMajor, VersionMinor, MaxFileCopies, MaxDiskBusy, CertFindType, CertMatchValue, AgentOptions, SendIPAddress, TimeoutSeconds, DestLimitBytesPerMS}
            If (Not (parentSourceDatabasesRowByFK_SourceDatabases_ServiceConfigs) Is Nothing) Then
                columnValuesArray(2) = parentSourceDatabasesRowByFK_SourceDatabases_ServiceConfigs(0)
            End If
            rowServiceConfigsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowServiceConfigsRow)
            Return rowServiceConfigsRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Function FindByServiceConfigId(ByVal ServiceConfigId As System.Guid) As ServiceConfigsRow
            Return CType(Me.Rows.Find(New Object() {ServiceConfigId}),ServiceConfigsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ServiceConfigsDataTable = CType(MyBase.Clone,ServiceConfigsDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ServiceConfigsDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnServiceConfigId = MyBase.Columns("ServiceConfigId")
            Me.columnSID = MyBase.Columns("SID")
            Me.columnDBGUID = MyBase.Columns("DBGUID")
            Me.columnServerId = MyBase.Columns("ServerId")
            Me.columnComputerName = MyBase.Columns("ComputerName")
            Me.columnTracePath = MyBase.Columns("TracePath")
            Me.columnFlags = MyBase.Columns("Flags")
            Me.columnAlterDate = MyBase.Columns("AlterDate")
            Me.columnAlterUser = MyBase.Columns("AlterUser")
            Me.columnSystemLimitBytesPerMS = MyBase.Columns("SystemLimitBytesPerMS")
            Me.columnSystemLimitPercentOfNet = MyBase.Columns("SystemLimitPercentOfNet")
            Me.columnVersionMajor = MyBase.Columns("VersionMajor")
            Me.columnVersionMinor = MyBase.Columns("VersionMinor")
            Me.columnMaxFileCopies = MyBase.Columns("MaxFileCopies")
            Me.columnMaxDiskBusy = MyBase.Columns("MaxDiskBusy")
            Me.columnCertFindType = MyBase.Columns("CertFindType")
            Me.columnCertMatchValue = MyBase.Columns("CertMatchValue")
            Me.columnAgentOptions = MyBase.Columns("AgentOptions")
            Me.columnSendIPAddress = MyBase.Columns("SendIPAddress")
            Me.columnTimeoutSeconds = MyBase.Columns("TimeoutSeconds")
            Me.columnDestLimitBytesPerMS = MyBase.Columns("DestLimitBytesPerMS")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Private Sub InitClass()
            Me.columnServiceConfigId = New Global.System.Data.DataColumn("ServiceConfigId", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnServiceConfigId)
            Me.columnSID = New Global.System.Data.DataColumn("SID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSID)
            Me.columnDBGUID = New Global.System.Data.DataColumn("DBGUID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDBGUID)
            Me.columnServerId = New Global.System.Data.DataColumn("ServerId", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnServerId)
            Me.columnComputerName = New Global.System.Data.DataColumn("ComputerName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnComputerName)
            Me.columnTracePath = New Global.System.Data.DataColumn("TracePath", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTracePath)
            Me.columnFlags = New Global.System.Data.DataColumn("Flags", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFlags)
            Me.columnAlterDate = New Global.System.Data.DataColumn("AlterDate", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAlterDate)
            Me.columnAlterUser = New Global.System.Data.DataColumn("AlterUser", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAlterUser)
            Me.columnSystemLimitBytesPerMS = New Global.System.Data.DataColumn("SystemLimitBytesPerMS", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSystemLimitBytesPerMS)
            Me.columnSystemLimitPercentOfNet = New Global.System.Data.DataColumn("SystemLimitPercentOfNet", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSystemLimitPercentOfNet)
            Me.columnVersionMajor = New Global.System.Data.DataColumn("VersionMajor", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVersionMajor)
            Me.columnVersionMinor = New Global.System.Data.DataColumn("VersionMinor", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVersionMinor)
            Me.columnMaxFileCopies = New Global.System.Data.DataColumn("MaxFileCopies", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaxFileCopies)
            Me.columnMaxDiskBusy = New Global.System.Data.DataColumn("MaxDiskBusy", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaxDiskBusy)
            Me.columnCertFindType = New Global.System.Data.DataColumn("CertFindType", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCertFindType)
            Me.columnCertMatchValue = New Global.System.Data.DataColumn("CertMatchValue", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCertMatchValue)
            Me.columnAgentOptions = New Global.System.Data.DataColumn("AgentOptions", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAgentOptions)
            Me.columnSendIPAddress = New Global.System.Data.DataColumn("SendIPAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSendIPAddress)
            Me.columnTimeoutSeconds = New Global.System.Data.DataColumn("TimeoutSeconds", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTimeoutSeconds)
            Me.columnDestLimitBytesPerMS = New Global.System.Data.DataColumn("DestLimitBytesPerMS", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDestLimitBytesPerMS)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnServiceConfigId}, true))
            Me.columnServiceConfigId.AllowDBNull = false
            Me.columnServiceConfigId.Unique = true
            Me.columnTimeoutSeconds.DefaultValue = CType(0,Short)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Function NewServiceConfigsRow() As ServiceConfigsRow
            Return CType(Me.NewRow,ServiceConfigsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ServiceConfigsRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ServiceConfigsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ServiceConfigsRowChangedEvent) Is Nothing) Then
                RaiseEvent ServiceConfigsRowChanged(Me, New ServiceConfigsRowChangeEvent(CType(e.Row,ServiceConfigsRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ServiceConfigsRowChangingEvent) Is Nothing) Then
                RaiseEvent ServiceConfigsRowChanging(Me, New ServiceConfigsRowChangeEvent(CType(e.Row,ServiceConfigsRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ServiceConfigsRowDeletedEvent) Is Nothing) Then
                RaiseEvent ServiceConfigsRowDeleted(Me, New ServiceConfigsRowChangeEvent(CType(e.Row,ServiceConfigsRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ServiceConfigsRowDeletingEvent) Is Nothing) Then
                RaiseEvent ServiceConfigsRowDeleting(Me, New ServiceConfigsRowChangeEvent(CType(e.Row,ServiceConfigsRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Sub RemoveServiceConfigsRow(ByVal row As ServiceConfigsRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As DBAgentConfig = New DBAgentConfig()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "ServiceConfigsDataTable"
            type.Attributes.Add(attribute2)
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
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class AgentConnectionsDataTable
        Inherits Global.System.Data.TypedTableBase(Of AgentConnectionsRow)
        
        Private columnConnectionId As Global.System.Data.DataColumn
        
        Private columnSourceServiceConfigId As Global.System.Data.DataColumn
        
        Private columnDestServiceConfigId As Global.System.Data.DataColumn
        
        Private columnRouteServiceConfigId As Global.System.Data.DataColumn
        
        Private columnRouteAgentConfigId As Global.System.Data.DataColumn
        
        Private columnAccessName As Global.System.Data.DataColumn
        
        Private columnPriority As Global.System.Data.DataColumn
        
        Private columnCompression As Global.System.Data.DataColumn
        
        Private columnPerformanceTestDate As Global.System.Data.DataColumn
        
        Private columnLatency As Global.System.Data.DataColumn
        
        Private columnBestBytesPerMS As Global.System.Data.DataColumn
        
        Private columnLimitBytesPerMS As Global.System.Data.DataColumn
        
        Private columnLimitPercentOfNet As Global.System.Data.DataColumn
        
        Private columnTimeoutSeconds As Global.System.Data.DataColumn
        
        Private columnSendIPAddress As Global.System.Data.DataColumn
        
        Private columnFlags As Global.System.Data.DataColumn
        
        Private columnAlterDate As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AgentConnections"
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
        Public ReadOnly Property ConnectionIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnConnectionId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property SourceServiceConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceServiceConfigId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property DestServiceConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDestServiceConfigId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property RouteServiceConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRouteServiceConfigId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property RouteAgentConfigIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRouteAgentConfigId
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
        Public ReadOnly Property PriorityColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPriority
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property CompressionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCompression
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property PerformanceTestDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPerformanceTestDate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property LatencyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLatency
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property BestBytesPerMSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBestBytesPerMS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public ReadOnly Property LimitBytesPerMSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLimitBytesPerMS
            End Get
        End Property
        
    End Class
    
End Class
