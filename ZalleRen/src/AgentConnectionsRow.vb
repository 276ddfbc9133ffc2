Partial Public Class DBAgentConfig

    ''' <summary>
    ''' Values that the merge and export code reads on a connection but that live on its related
    ''' rows: the source service config (FK_ServiceConfigs_AgentConnections) and the agent the
    ''' connection is routed to (FK_AgentConfigs_AgentConnections1).
    ''' </summary>
    Partial Public Class AgentConnectionsRow

        ''' <summary>The computer the connection starts from; Nothing when its service config is absent.</summary>
        Public ReadOnly Property SourceComputer As String
            Get
                Dim s As ServiceConfigsRow = ServiceConfigsRowByFK_ServiceConfigs_AgentConnections
                If s Is Nothing Then Return Nothing
                Return s.ComputerName
            End Get
        End Property

        Public Function IsComputerNameNull() As Boolean
            Return SourceComputer Is Nothing
        End Function

        ''' <summary>The service config the connection belongs to, its source.</summary>
        Public ReadOnly Property ServiceConfigId As Guid
            Get
                Return SourceServiceConfigId
            End Get
        End Property

        ''' <summary>The agent the connection is routed to.</summary>
        Public ReadOnly Property AgentConfigId As Guid
            Get
                Return RouteAgentConfigId
            End Get
        End Property

        ''' <summary>Binding, encryption and port of the destination agent; 0 when that agent is absent.</summary>
        Public ReadOnly Property DestBindingType As Integer
            Get
                Dim a As AgentConfigsRow = Me.AgentConfigsRow
                Return If(a Is Nothing, 0, a.BindingType)
            End Get
        End Property

        Public ReadOnly Property DestEncryptionType As Integer
            Get
                Dim a As AgentConfigsRow = Me.AgentConfigsRow
                Return If(a Is Nothing, 0, a.EncryptionType)
            End Get
        End Property

        Public ReadOnly Property DestPortNumber As Integer
            Get
                Dim a As AgentConfigsRow = Me.AgentConfigsRow
                Return If(a Is Nothing, 0, a.PortNumber)
            End Get
        End Property
    End Class

End Class
