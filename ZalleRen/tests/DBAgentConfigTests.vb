Option Strict On
Option Explicit On

Imports System.Data
Imports System.IO
Imports Xunit

''' <summary>
''' Checks the typed DBAgentConfig dataset in two ways. First, XML written without a schema reads
''' back with every row and column value intact. Second, deleting the one source database row
''' empties every dependent table.
''' </summary>
Public Class DBAgentConfigTests

    ''' <summary>
    ''' Fixed, distinct keys let each row be found again by its primary key after the round trip and
    ''' compared with its original.
    ''' </summary>
    Private Shared ReadOnly DbGuid As Guid = New Guid("11111111-1111-1111-1111-111111111111")
    Private Shared ReadOnly ServiceId As Guid = New Guid("22222222-2222-2222-2222-222222222222")
    Private Shared ReadOnly AgentId As Guid = New Guid("33333333-3333-3333-3333-333333333333")
    Private Shared ReadOnly ConnectionId As Guid = New Guid("44444444-4444-4444-4444-444444444444")
    Private Const AdapterId As String = "{ADAPTER-1}"
    ''' <summary>
    ''' One fixed local time fills every date column, so the compared values never depend on the
    ''' clock when the test runs.
    ''' </summary>
    Private Shared ReadOnly Stamp As New Date(2024, 3, 5, 6, 7, 8)

    ''' <summary>One row in every table, each tied to its parents by the dataset's relations.</summary>
    Private Shared Function FilledConfig() As DBAgentConfig
        Dim ds As New DBAgentConfig()
        ' The source database row goes in first, because the service row below takes its DBGUID
        ' and hangs off it through a relation.
        Dim src = ds.SourceDatabases.AddSourceDatabasesRow(DbGuid, Stamp, Stamp.AddYears(-1), "Local Definitions", 2, "<RSAKeyValue/>", "r1", "r2", 7)
        ' The row is built and filled before it is added, so the table only ever holds it with its
        ' required columns set.
        Dim svc = ds.ServiceConfigs.NewServiceConfigsRow()
        svc.ServiceConfigId = ServiceId
        svc.DBGUID = src.DBGUID
        svc.ComputerName = "HOSTA"
        svc.Flags = DBAgentConfig.ServiceConfigFlags.UserConfigEnabled
        svc.AlterDate = Stamp
        svc.SystemLimitBytesPerMS = 12.5
        svc.MaxFileCopies = 3
        ' CertMatchValue stays DBNull.
        ds.ServiceConfigs.AddServiceConfigsRow(svc)
        ' The typed Add method takes the parent row rather than its id. ProductId is then nulled
        ' so the round trip also covers a DBNull column.
        Dim agent = ds.AgentConfigs.AddAgentConfigsRow(AgentId, svc, "pipe", 8080, 4, 1, 16, Stamp, "admin", 100.25, 0.5, 30, 0)
        agent.SetProductIdNull()
        ' The one service row fills all three of the connection's service roles, and the agent
        ' above fills its agent role.
        ds.AgentConnections.AddAgentConnectionsRow(ConnectionId, svc, svc, svc, agent, "route", 100, 2, Stamp, 1.5F, 2.5F, 3.25, 0.75, 45, "10.0.0.1", 1, Stamp)
        ds.NetAdapters.AddNetAdaptersRow(svc, AdapterId, "Ethernet", 4, 6, Stamp)
        ' The rows start Unchanged, as rows read from a file do. So a later Delete marks them, and
        ' AcceptChanges then removes them.
        ds.AcceptChanges()
        Return ds
    End Function

    <Fact>
    Public Sub WrittenConfigReadsBackWithEveryRowAndValue()
        Dim original = FilledConfig()
        Dim xml As New StringWriter()
        ' IgnoreSchema writes data only, so the reader relies on the typed dataset's own schema
        ' for column types and relations.
        original.WriteXml(xml, XmlWriteMode.IgnoreSchema)

        Dim read As New DBAgentConfig()
        ' Constraints are off while rows load. Turning them back on checks every key and relation
        ' at once, so a broken relation throws here.
        read.EnforceConstraints = False
        read.ReadXml(New StringReader(xml.ToString()))
        read.EnforceConstraints = True

        Dim pairs As New List(Of Tuple(Of DataRow, DataRow)) From {
            Tuple.Create(Of DataRow, DataRow)(original.SourceDatabases.FindByDBGUID(DbGuid), read.SourceDatabases.FindByDBGUID(DbGuid)),
            Tuple.Create(Of DataRow, DataRow)(original.ServiceConfigs.FindByServiceConfigId(ServiceId), read.ServiceConfigs.FindByServiceConfigId(ServiceId)),
            Tuple.Create(Of DataRow, DataRow)(original.AgentConfigs.FindByAgentConfigId(AgentId), read.AgentConfigs.FindByAgentConfigId(AgentId)),
            Tuple.Create(Of DataRow, DataRow)(original.AgentConnections.FindByConnectionId(ConnectionId), read.AgentConnections.FindByConnectionId(ConnectionId)),
            Tuple.Create(Of DataRow, DataRow)(original.NetAdapters.FindByServiceConfigIdAdapterId(ServiceId, AdapterId), read.NetAdapters.FindByServiceConfigIdAdapterId(ServiceId, AdapterId))}
        For Each p In pairs
            Assert.NotNull(p.Item2)
            ' ItemArray holds every column, DBNull included, so one comparison covers each value
            ' of the row.
            Assert.Equal(p.Item1.ItemArray, p.Item2.ItemArray)
        Next

        Dim svc = read.ServiceConfigs.FindByServiceConfigId(ServiceId)
        Assert.Equal("HOSTA", svc.ComputerName)
        Assert.NotEqual(0, svc.Flags And DBAgentConfig.ServiceConfigFlags.UserConfigEnabled)
        ' The typed property is expected to give Nothing for the DBNull column rather than throw.
        Assert.Null(svc.CertMatchValue)
        Assert.Equal(DbGuid, svc.SourceDatabasesRow.DBGUID)
        Dim agent = read.AgentConfigs.FindByAgentConfigId(AgentId)
        Assert.True(agent.IsProductIdNull())
        Assert.Equal(CShort(30), agent.TimeoutSeconds)
        Dim conn = read.AgentConnections.FindByConnectionId(ConnectionId)
        ' Following the relation must give the very row instance held in the read dataset, not an
        ' equal copy.
        Assert.Same(agent, conn.AgentConfigsRow)
        Assert.Equal(CByte(100), conn.Priority)
        Assert.Equal(1.5F, conn.Latency)
    End Sub

    <Fact>
    Public Sub CascadeDeleteAndTypedSelectFollowTheRelations()
        Dim ds = FilledConfig()
        Dim svc = ds.ServiceConfigs.FindByServiceConfigId(ServiceId)

        ' The GUID is quoted in the filter expression, and a random GUID at the next line must
        ' select nothing.
        Dim selected = CType(ds.AgentConfigs.Select($"ServiceConfigId='{ServiceId}'"), DBAgentConfig.AgentConfigsRow())
        Assert.Equal(AgentId, Assert.Single(selected).AgentConfigId)
        Assert.Empty(CType(ds.AgentConfigs.Select($"ServiceConfigId='{Guid.NewGuid()}'"), DBAgentConfig.AgentConfigsRow()))
        Assert.Single(svc.GetAgentConnectionsRowsByFK_ServiceConfigs_AgentConnections2())

        ' Only the source database row is deleted. Every child table is empty afterwards, so the
        ' delete must have followed the relations down through services to agents, connections and
        ' adapters.
        ds.SourceDatabases.FindByDBGUID(DbGuid).Delete()
        ds.AcceptChanges()

        Assert.Equal(0, ds.ServiceConfigs.Count)
        Assert.Equal(0, ds.AgentConfigs.Count)
        Assert.Equal(0, ds.AgentConnections.Count)
        Assert.Equal(0, ds.NetAdapters.Count)
    End Sub

End Class
