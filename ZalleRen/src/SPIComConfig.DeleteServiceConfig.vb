' Removes one service configuration, found by id, from the shared in-memory configuration dataset
' and from the cache keyed by computer name, along with its agent configuration rows, then writes
' the dataset back out as XML. All work runs under a write lock on s_LockDBAndConfig, and failures
' are attached to the trace and rethrown, with exit tracing done in Finally.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ServiceModel
Imports SPIStdBaseLib
Imports SPIStdBaseWLib
Imports SPIStdEnumLib
Imports SPIDBLib
Imports SPILicenseLib
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Authentication
Imports System.Security.Cryptography

Partial Public Class SPIComConfig
    Implements IDisposable



    Public Sub DeleteServiceConfig(ServiceConfigId As Guid)
        If Not IsSPICommonInitialized Then Throw New ApplicationException("InitServiceConfig was not called.")
        Dim rtn As Integer
        Try
            rtn = cSPI.SPIEnter("SPIComConfig.DeleteServiceConfig ServiceConfigId=" & ServiceConfigId.ToString, SPIBase.EnterExitTraceLevels.Minimum)
            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                If s_DBConfig Is Nothing Then Throw New ApplicationException("The configuration database has not been loaded.")
                Dim ComputerName As String = (From s In s_DBConfig.ServiceConfigs).Where(Function(s) s.ServiceConfigId = ServiceConfigId).Select(Function(s) s.ComputerName).FirstOrDefault
                ' An unknown id returns quietly; leaving the Using block releases the lock, and
                ' Finally still calls SPIExit.
                If ComputerName Is Nothing Then Exit Sub
                ' Cache keys are upper-invariant computer names, so removal must use the same
                ' casing.
                s_ServiceConfigs.Remove(ComputerName.ToUpperInvariant)
                Dim ServiceConfigRow As DBAgentConfig.ServiceConfigsRow = (From d In s_DBConfig.ServiceConfigs).Where(Function(d) d.ServiceConfigId = ServiceConfigId).FirstOrDefault
                If ServiceConfigRow Is Nothing OrElse ServiceConfigRow.RowState = DataRowState.Detached OrElse ServiceConfigRow.RowState = DataRowState.Deleted Then Exit Sub
                ' Gathers the child agent rows with a DataTable filter expression on
                ' ServiceConfigId.
                Dim ScRows As DBAgentConfig.AgentConfigsRow() = CType(s_DBConfig.AgentConfigs.Select(String.Format("ServiceConfigId='{0}'", ServiceConfigId)), DBAgentConfig.AgentConfigsRow())
                For Each mt As DBAgentConfig.AgentConfigsRow In ScRows
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Deleting AgentConfigsRow:" & Environment.NewLine & SPIAdoNet.DisplayRow(s_DBConfig.AgentConfigs, mt), True, True)
                    mt.Delete()
                Next
                ' Commits the child deletions, dropping those rows from the table, before the
                ' parent row is deleted.
                s_DBConfig.AcceptChanges()
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Deleting ServiceConfigRow:" & Environment.NewLine & SPIAdoNet.DisplayRow(s_DBConfig.ServiceConfigs, ServiceConfigRow), True, True)
                ServiceConfigRow.Delete()
                ' Commits the parent deletion so the XML written next no longer contains the row.
                s_DBConfig.AcceptChanges()
                WriteXMLDatabase()
            End Using
        Catch ex As Exception : cSPI.SPI_ErrAttach(0, "", False, -1, False, SPIBase.EventSeverity.None, SPIBase.EventCategory.None, ex, "") : Throw : Finally : cSPI.SPIExit(rtn) : End Try
    End Sub
End Class
