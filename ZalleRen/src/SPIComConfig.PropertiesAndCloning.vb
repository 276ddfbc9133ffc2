' Exposes read-only service names and fixed configuration values, and hands out copies of the
' shared configuration dataset s_DBConfig, always reading it under a read lock on
' s_LockDBAndConfig. CloneDBtoXML makes sure a local agent service config exists, adds to the
' caller's server set the computers that serve as routes for other agents' connections, and clones
' the rows for that set. It then stamps the registration values and a new RSA public key on the
' first source database and writes the data as schema-less XML. Finally it signs that text with
' the matching private key. CloneConfigDataset returns a full copy without the public key or
' network adapter rows.
Imports System
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports SPIDBLib
Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdBaseWLib
Imports SPIStdEnumLib
Imports SPILicenseLib
Imports SPILicenseLib.SPICrypto
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading.Thread

Partial Public Class SPIComConfig
    Implements IDisposable
    Private Const ModuleName As String = "SPIComConfig"
    Public ReadOnly Property ServiceName_FileIOService As String
        Get
            Return _ServiceName_FileIOService
        End Get
    End Property
    Public ReadOnly Property ServiceName_UdpFileIOService As String
        Get
            Return _ServiceName_UdpFileIOService
        End Get
    End Property
    Public ReadOnly Property ServiceName_JrnlService As String
        Get
            Return _ServiceName_JrnlService
        End Get
    End Property
    Public ReadOnly Property ServiceName_StatusService As String
        Get
            Return _ServiceName_StatusService
        End Get
    End Property
    Public ReadOnly Property ServiceName_HubService As String
        Get
            Return _ServiceName_HubService
        End Get
    End Property


    '--  Configuration in a database --
    Public ReadOnly Property DBConfigLoaded As Boolean
        Get
            ' True once the shared dataset has been assigned, whichever instance assigned it.
            Return (Not s_DBConfig Is Nothing)
        End Get
    End Property

    'Current config structures 
    Public ReadOnly Property DBSchemaVersion As Integer
        Get
            Return 1
        End Get
    End Property

    'Any non file databases such as databases on sql servers

    Private _UseXMLDB As Boolean
    Friend m_ForClientProgram As Boolean
    Private _ForLocalConfigUtility As Boolean
    Private _AllAdapters As ObservableCollection(Of NetAdapterConfig)
    Friend _ListenAdapterList As List(Of NetAdapterConfig)
    Private disposedValue As Boolean

    <DllImport("Kernel32.dll", EntryPoint:="GetVersionEx", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetVersionEx(ByRef VerInfo As OSVERSIONINFOEX) As Boolean
    End Function

    Public ReadOnly Property RemoteDBGuid As Guid
        Get
            ' Builds a new Guid on each call, but always from the same literal, so every call
            ' returns an equal value.
            Return New Guid("F72463E3-E975-40E7-848D-0FA39CCC9960")
        End Get
    End Property
    Public ReadOnly Property DefaultMaxFileCopies As Short
        Get
            ' Short.MaxValue is 32767.
            Return Short.MaxValue
        End Get
    End Property
    Public ReadOnly Property DefaultMaxDiskBusy As Short
        Get
            Return 100
        End Get
    End Property

    Public Function CloneDBtoXML(Reg1 As String, Reg2 As String, ServerNameList As HashSet(Of String)) As String
        Dim EnterToken As Integer
        Try
            ' If this call throws, EnterToken stays 0, and the Finally still passes that 0 to
            ' SPIExit.
            EnterToken = cSPI.SPIEnter("ServiceConfig.CloneDBtoXML", SPIBase.EnterExitTraceLevels.Normal)

            Dim cfgagt As ServiceConfig
            ' Looks up the service config for the upper-cased local computer name, creating one
            ' with these defaults if needed; its DBGUID is passed to CloneDBForServers below.
            cfgagt = Me.FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerNameUpper, "", MFTEnums.AgentConfig_Flags.LocalAgent, MFTEnums.BindingTypes.NetTcp, MFTEnums.EncryptionTypes.None, 0, MFTEnums.Server_ServiceConfigsFlags.None)

            ' With an empty set no route computers are added, and the clone is made for the empty
            ' set as given.
            If ServerNameList.Count > 0 Then
                Using SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                    Dim ServiceConfigId As Guid
                    ' Picks the id of the first service config that has no computer name or whose
                    ' name is not in the requested set; connections owned by that config are
                    ' excluded below.
                    ServiceConfigId = (From s In s_DBConfig.ServiceConfigs
                                       Where (s.IsComputerNameNull() OrElse ServerNameList.Contains(s.ComputerName.ToUpperInvariant()) = False)
                                       Select sid = s.ServiceConfigId).FirstOrDefault

                    ' Joins each agent connection to the service config it routes through, and
                    ' yields that route computer's upper-cased name when the connection has a
                    ' computer name of its own.
                    For Each ComputerName As String In (From a In
                                                            (From s In s_DBConfig.ServiceConfigs
                                                             Join c In s_DBConfig.AgentConnections On s.ServiceConfigId Equals c.RouteServiceConfigId
                                                             Where (c.ServiceConfigId <> ServiceConfigId AndAlso Not c.IsComputerNameNull())
                                                             Select s, c)
                                                        Select a.s.ComputerName.ToUpperInvariant()).ToList
                        ' Changes the caller's HashSet; a name already present is ignored.
                        ServerNameList.Add(ComputerName)
                    Next
                End Using
            End If

            Const DefaultCreateRouteConnection As Boolean = False
            Dim outdb As DBAgentConfig = Me.CloneDBForServers(ServerNameList, cfgagt.ServiceConfigsRow.DBGUID, DefaultCreateRouteConnection)

            'Add the RegNums
            outdb.SourceDatabases(0).Reg1 = Reg1
            ' Assumes the clone holds at least one SourceDatabases row; indexing row 0 throws
            ' otherwise.
            outdb.SourceDatabases(0).Reg2 = Reg2


            'Add the public key so that the client can use a new one of its own
            Dim RSAC As RSACryptoServiceProvider
            RSAC = New RSACryptoServiceProvider()
            ' False exports only the public parameters; the private half stays in RSAC for signing
            ' below.
            outdb.SourceDatabases(0).PublicKey = RSAC.ToXmlString(False)
            ' Marks every row unchanged, so the copy holds no pending edits when written out.
            outdb.AcceptChanges()

            Using writer As StringWriter = New StringWriter()
                outdb.WriteXml(writer, XmlWriteMode.IgnoreSchema)
                writer.Flush()
                CloneDBtoXML = writer.GetStringBuilder.ToString
            End Using

            'Sign the document
            Using lic = New SPILicense(cSPI)
                'Sign the xml text
                Dim SXML As New Signing
                ' True exports the private parameters as well, which signing needs; the unsigned
                ' XML is then replaced by the signed text.
                Dim SignedXML As String = SXML.SignXmlDocument(CloneDBtoXML, RSAC.ToXmlString(True))
                CloneDBtoXML = SignedXML
            End Using

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            ' Rethrows the same exception once it has been logged, so the caller still sees the
            ' failure.
            Throw
        Finally
            cSPI.SPIExit(EnterToken)
        End Try
    End Function


    Public Function CloneConfigDataset() As DBAgentConfig
        Dim db As DBAgentConfig
        Using SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
            ' The copy holds both schema and data, so the edits below change only the returned
            ' dataset, not the shared one.
            db = s_DBConfig.Copy
            db.SourceDatabases.Item(0).PublicKey = ""
            db.NetAdapters.Clear() 'The clients don't like this data
        End Using
        Return db
    End Function
End Class
