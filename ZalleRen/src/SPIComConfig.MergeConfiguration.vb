' Merges a configuration dataset received from another machine into this agent's shared
' configuration. The method removes the incoming source database row with an empty GUID, validates
' the dataset, and takes the first non-empty database GUID among its service configs as the merge
' target. Under the write lock on s_LockDBAndConfig it checks for a user-enabled local
' configuration, calls MergeInUpdates, and on success runs RemoveObsoleteServiceConfigClasses and
' then UpdateLocalDBFromMerge.
Option Strict On
Option Explicit On
Option Infer On

Imports SPIStdBaseWLib
Imports SPIStdBaseLib.SPIBase
Imports System.Data.SqlClient
Partial Public Class SPIComConfig
    Implements IDisposable

#Region "Public Types and Constants"

#End Region

    ''' <summary>
    ''' When used by an agent, calling this method will import any configuration updates from the server.
    ''' </summary>
    Public Function MergeConfiguration(DBUpdates As DBAgentConfig, SourceMachine As String) As Boolean
        ' Nothing for a Boolean is False, so a Hub machine or an update with no database GUID
        ' returns False.
        Dim lFnRet As Boolean = Nothing
        Dim lTraceId As Integer

        Try
            lTraceId = cSPI.SPIEnter(NameOf(SPIComConfig) & ".MergeConfiguration from " & SourceMachine, EnterExitTraceLevels.Low)

            If cSPI.ProductCategory = ProductCategories.Hub Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Ignoring configuration update because the current machine is a Hub. ", True, True)
            Else
                Dim lGuidItem = (From d In DBUpdates.SourceDatabases
                                 Where d.DBGUID = Guid.Empty
                                 Select d).FirstOrDefault

                If lGuidItem IsNot Nothing Then
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Removing all DBGUID=Guid.Empty references and children from DBUpdates.", True, True)
                    ' AcceptChanges after Delete drops the row from the dataset, so later queries
                    ' and the merge no longer see it; only the first matching row is removed.
                    lGuidItem.Delete()
                    DBUpdates.AcceptChanges()
                End If
                ValidateConfigDB(DBUpdates)

                ' Comparing a Guid with Nothing compares it with Guid.Empty, so this yields the
                ' first non-empty GUID, or Guid.Empty when there is none.
                Dim lCurrentDBGuid As Guid = (From s In DBUpdates.ServiceConfigs
                                              Where s.DBGUID <> Nothing
                                              Select s.DBGUID).FirstOrDefault

                If lCurrentDBGuid = Guid.Empty Then
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("No updates are present. ", True, True)
                Else
                    ' The full dataset dump is written only in debug mode, with config tracing on,
                    ' or when the ConfigPkgs detail bit is set.
                    If cSPI.cSPILog.LogIsActive AndAlso (cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And SPILogV2.LogDetailLevels.ConfigPkgs) <> 0) Then
                        cSPI.cSPILog.InsertMsg("DBUpdates: " & Environment.NewLine & SPIDBLib.SPIAdoNet.DisplayDatasetRows(DBUpdates, True), True, True)
                    End If

                    ' The lock spans the check, the merge and the follow-up steps, so readers of
                    ' s_DBConfig never see a partly merged state.
                    Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                        ' Both names are upper-cased, so the match ignores case; updates that come
                        ' from this machine, or any update on MFT, skip the check.
                        If Not cSPI.IsMFT AndAlso Not MachineName.LocalMachine.ComputerNameUpper = SourceMachine.ToUpperInvariant Then
                            Dim lFoundCpe = (From s In s_DBConfig.ServiceConfigs
                                              Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper And
                                          s.DBGUID = s_DBGuid AndAlso ((s.Flags And DBAgentConfig.ServiceConfigFlags.UserConfigEnabled) <> 0)
                                              Select True).FirstOrDefault
                            ' A local service config for the current database with
                            ' UserConfigEnabled set blocks updates from other machines.
                            If lFoundCpe Then Throw New SPIException(cSPI, Nothing, 0, SPI_Msg(6961), EventSeverity.Error, EventCategory.Configuration, "")
                        End If

                        lFnRet = MergeInUpdates(DBUpdates, lCurrentDBGuid)

                        If lFnRet Then
                            RemoveObsoleteServiceConfigClasses()

                            If cSPI.ProductCategory <> ProductCategories.Hub Then UpdateLocalDBFromMerge(lCurrentDBGuid)
                        End If
                    End Using
                End If
            End If

        Catch ex As Exception
            ' The error is annotated and rethrown unchanged, and the Finally block closes the
            ' trace entry on every path.
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(lTraceId)
        End Try
        Return lFnRet
    End Function


End Class
