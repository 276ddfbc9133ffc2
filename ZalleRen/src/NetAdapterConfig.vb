Imports System.ComponentModel
Imports SPIStdBaseLib

''' <summary>
''' One row of the NetAdapters table: a network interface of this computer, or (FilterItem) a row
''' standing for every interface of one type. Bits 1 and 2 of Flags hold the user's choice.
''' </summary>
Public Class NetAdapterConfig
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Bits 1 and 2 hold the user's choice; FilterItem marks a row that stands for a whole
    ''' interface type.
    ''' </summary>
    <Flags> Public Enum NetAdapter_Flags
        None = 0
        Selected = 1
        DoNotSelect = 2
        FilterItem = 4
    End Enum

    Friend m_NetAdapterRow As DBAgentConfig.NetAdaptersRow
    ''' <summary>
    ''' Kept for its s_LockDBAndConfig lock, which guards writes to the row.
    ''' </summary>
    Private m_ComConfig As SPIComConfig

    Friend Sub New(ByVal NetAdapterRow As DBAgentConfig.NetAdaptersRow, ByVal ComConfig As SPIComConfig)
        m_NetAdapterRow = NetAdapterRow
        m_ComConfig = ComConfig
    End Sub

    Public ReadOnly Property AdapterId As String
        Get
            Return m_NetAdapterRow.AdapterId
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            Return m_NetAdapterRow.Description
        End Get
    End Property
    Public ReadOnly Property Flags As NetAdapter_Flags
        Get
            Return CType(m_NetAdapterRow.Flags, NetAdapter_Flags)
        End Get
    End Property
    Public ReadOnly Property NetworkInterfaceType As System.Net.NetworkInformation.NetworkInterfaceType
        Get
            Return CType(m_NetAdapterRow.NetworkInterfaceType, System.Net.NetworkInformation.NetworkInterfaceType)
        End Get
    End Property

    ''' <summary>True or False once the user has chosen, Nothing while no choice is stored.</summary>
    Public Property IsSelected As Boolean?
        Get
            ' Selected is tested first, so a row with both bits set reads as True.
            If (Flags And NetAdapter_Flags.Selected) <> 0 Then Return True
            If (Flags And NetAdapter_Flags.DoNotSelect) <> 0 Then Return False
            Return Nothing
        End Get
        Set(value As Boolean?)
            ' The write lock covers both reading the current Flags and storing the new value.
            Using SPIReaderWriterWait.CreateWriteLock(m_ComConfig.s_LockDBAndConfig)
                ' Clears only the two choice bits and keeps the others. Example: Flags 6
                ' (DoNotSelect, FilterItem) set to True becomes 4, then 5.
                Dim NewFlags As NetAdapter_Flags = Flags And Not (NetAdapter_Flags.Selected Or NetAdapter_Flags.DoNotSelect)
                If value.HasValue Then NewFlags = NewFlags Or If(value.Value, NetAdapter_Flags.Selected, NetAdapter_Flags.DoNotSelect)
                ' Returning inside Using still releases the lock, and no event is raised when
                ' nothing changed.
                If NewFlags = Flags Then Return
                m_NetAdapterRow.Flags = NewFlags
            End Using
            ' Raised after the Using block ends, so handlers run without the lock held.
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Flags and NetworkInterfaceType get no notification here.
    ''' </summary>
    Public Sub AllPropertiesChanged()
        OnPropertyChanged("AdapterId")
        OnPropertyChanged("Description")
        OnPropertyChanged("IsSelected")
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Overrides Function ToString() As String
        Return $"NetAdapterConfig AdapterId={AdapterId}, Description={Description}, Flags={Flags}, NetworkInterfaceType={NetworkInterfaceType}, IsSelected={IsSelected}"
    End Function
End Class
