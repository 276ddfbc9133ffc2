' Finds a product-specific XML configuration file through a registry key, merges it into the
' class's single configuration dataset, and writes that dataset back out. The program id chooses
' the file name and the product id chooses the registry key name; any other program id leaves the
' method at once. The native registry view is checked before the Wow6432Node view, so a key
' written under either view is found. A missing key, an empty path or a missing file is logged and
' ends the merge without error. The uninitialized check throws to the caller, while exceptions
' inside the Try block go to SPI_ErrAttach instead.
Imports SPIDBLib
Imports System.IO
Imports SPIStdBaseLib.SPIBase

Partial Public Class SPIComConfig
    Implements IDisposable

#Region "Merge In Remote Configuration (32bits -> 64 bits handling)"
    Private Sub MergeInRemoteConfiguration()
        Dim regKeyName As String
        Dim fileName As String
        ' Every later step goes through SPIBaseSource.cSPI, so this check must come first.
        If Not SPIBaseSource.IsSPICommonInitialized Then Throw New ApplicationException("InitServiceConfig was not called.")

        ' Example: a sync program running with ProductD reads key SyncLockStatus9 and file
        ' SyncLockStatus.xml.
        Select Case SPIBaseSource.cSPI.SPIProgramId
            Case SPIProgramIds._SPIE_SPI_PROGID_SYNC
                If ProductId = ProductIds.ProductRocessorEx Then
                    regKeyName = "SyncLockStatus8"
                ElseIf ProductId = ProductIds.ProductD Then
                    regKeyName = "SyncLockStatus9"
                ElseIf ProductId = ProductIds.ProductU Then
                    regKeyName = "SyncLockStatusMFT"
                Else
                    regKeyName = "SyncLockStatus7"
                End If

                fileName = "SyncLockStatus.xml"
            Case SPIProgramIds._SPIE_SPI_PROGID_PCCONFIG,
                 SPIProgramIds._SPIE_SPI_PROGID_LICENSETESTCONTROL 'SPIPro development
                ' This branch tests ProductRocessorEx8 and ProductD9, not the ProductRocessorEx
                ' and ProductD values used by the sync branch. Any product not matched here gets
                ' SyncEndpoint.
                If ProductId = ProductIds.ProductRocessorEx8 Then
                    regKeyName = "SyncEndpoint8"
                ElseIf ProductId = ProductIds.ProductD9 Then
                    regKeyName = "SyncEndpoint9"
                ElseIf ProductId = ProductIds.ProductU Then
                    regKeyName = "MFTEndpoint"
                ElseIf ProductId = ProductIds.ProductR Then
                    regKeyName = "SyncEndpoint7"
                Else
                    regKeyName = "SyncEndpoint"
                End If

                fileName = "SyncEndpoint.xml"
            Case Else
                ' This return comes before SPIEnter, so no enter/exit trace pair is written for
                ' other programs.
                Return
        End Select

        Dim lRegistry As Microsoft.Win32.RegistryKey = Nothing
        Dim mStk As Integer
        Try

            mStk = SPIBaseSource.cSPI.SPIEnter("SPIComConfig.MergeInRemoteConfiguration", EnterExitTraceLevels.Normal)
            Dim fullPath As String = ""

            lRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\BravaDor\" & regKeyName, False)
            If lRegistry Is Nothing Then
                lRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\BravaDor\" & regKeyName, False)
            End If
            If lRegistry Is Nothing Then
                If SPIBaseSource.cSPI.cSPILog.LogIsActive Then SPIBaseSource.cSPI.cSPILog.InsertMsg("No remote configuration registry key found for: " & regKeyName, True, True)
                Return
            End If
            ' CStr of a missing value gives Nothing, and Len of Nothing is zero, so a missing
            ' value and an empty string both stop below.
            fullPath = CStr(lRegistry.GetValue("ConnectionConfigPath"))

            If Len(fullPath) = 0 Then
                If SPIBaseSource.cSPI.cSPILog.LogIsActive Then SPIBaseSource.cSPI.cSPILog.InsertMsg("No remote configuration path found for: " & regKeyName, True, True)
                Return
            End If

            fullPath = SPIBaseSource.cSPI.SPI_BackslashAtEnd(fullPath, "\") & fileName

            If Not File.Exists(fullPath) Then
                If SPIBaseSource.cSPI.cSPILog.LogIsActive Then SPIBaseSource.cSPI.cSPILog.InsertMsg("No remote configuration file found at: " & fullPath, True, True)
                Return
            End If

            SPIBaseSource.cSPI.cSPILog.InsertMsg(String.Format("Adding network configuration from: {0}", fullPath), True, True)

            Dim configDB As New DBAgentConfig
            ' Constraints are off while reading so that rows can load in any order. Turning them
            ' back on checks the whole set and throws on a violation. AcceptChanges then marks the
            ' loaded rows as unchanged.
            configDB.EnforceConstraints = False
            configDB.ReadXml(fullPath, Data.XmlReadMode.IgnoreSchema)
            configDB.EnforceConstraints = True
            configDB.AcceptChanges()

            ValidateConfigDB(configDB)

            'Merge the remote configuration db in to the underlying single db
            MergeDataset(configDB, RemoteDBGuid, True)
            ' This write only runs when the read, the validation and the merge finish without
            ' throwing.
            WriteXMLDatabase()

        Catch ex As Exception
            SPIBaseSource.cSPI.SPI_ErrAttach(0, "Unable to merge in a remote configuration. ", False, -1, False, EventSeverity.None, EventCategory.None, ex, "")
        Finally
            ' Being in Finally, this close runs on every exit from the Try, including the early
            ' returns.
            If Not lRegistry Is Nothing Then
                lRegistry.Close()
                lRegistry = Nothing
            End If
            ' This call is matched with SPIEnter through the value that SPIEnter returned.
            SPIBaseSource.cSPI.SPIExit(mStk)
        End Try
    End Sub
#End Region


End Class
