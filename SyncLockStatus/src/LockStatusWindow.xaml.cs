/*
 * Runs a tray-resident WPF window that shows lock records, known servers and user options, and it
 * owns the process-wide SPIBase logging object while the window lives. The constructor builds the
 * SPIBase object, theme and tray icon, then runs the app initializer, and only after that attaches
 * the window and button events. Tray menu items and a double-click on the icon go to handlers that
 * refresh server subscriptions and then open a tab. Options are read lazily from the current
 * user's registry key and written back only when they change. Closing only hides the window unless
 * the static ShutDown flag is set; the Closed handler then disposes the service set, the tray icon
 * and the SPIBase object.
 */
#pragma warning disable CS1591

using SPIClientConfigLib;
using SPILicenseLib;
using SPIStdBaseLib;
using SPIStdBaseWLib;
using SPIWPFLib;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO.Ports;
using System.Linq;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using WinFormToolStripMenuItem = System.Windows.Forms.ToolStripMenuItem;

namespace SyncLockStatus
{
  /// <summary>
  /// Interaction logic for LockStatusWindow.xaml
  /// </summary>
  public partial class LockStatusWindow : Window
  {
    /// <summary>
    /// Prefix for every SPIEnter trace name in this class, so entries read as
    /// "LockStatusWindow.&lt;handler&gt;".
    /// </summary>
    private const string ModuleName = nameof(LockStatusWindow);
    private System.Windows.Forms.NotifyIcon _NotifyIcon;

    /// <summary>
    /// Swapping the icon through this setter moves the DoubleClick handler to the new icon. The old
    /// icon is unhooked first, so the handler is never attached twice and a discarded icon no
    /// longer opens the window.
    /// </summary>
    internal System.Windows.Forms.NotifyIcon NotifyIcon
    {
      get
      {
        return _NotifyIcon;
      }
      // Synchronized so that two threads assigning at once cannot both unhook the same old icon or
      // leave a handler on an icon that was replaced.
      [MethodImpl(MethodImplOptions.Synchronized)]
      set
      {
        if (_NotifyIcon != null)
        {
          _NotifyIcon.DoubleClick -= NotifyIcon_DoubleClick;
        }
        _NotifyIcon = value;
        if (value != null)
        {
          _NotifyIcon.DoubleClick += NotifyIcon_DoubleClick;
        }
      }
    }
    /// <summary>
    /// Created with the window and filled once by BuildNotifyIcon; calling BuildNotifyIcon again
    /// would append a second set of items to this same menu.
    /// </summary>
    private System.Windows.Forms.ContextMenuStrip m_NotifyMenu = new System.Windows.Forms.ContextMenuStrip();
    /// <summary>
    /// These Label properties feed the XAML bindings, which work because the constructor sets
    /// DataContext to this window. Each one reads the message table on every get, so nothing is
    /// cached.
    /// </summary>
    public string LabelLocks => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusLocks);
    public string LabelCommunications => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusCommunications);
    public string LabelOptions => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusOptions);
    public string LabelFolder => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusFolder);
    public string LabelFile => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusFile);
    public string LabelLockOwner => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusLockOwner);
    public string LabelBlockedUsers => SPIBaseSource.SPI_Msg((int) LockStatusMsgs.SPIMsgLockStatusBlockedUsers);
    public string LabelLockCreateTime => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusCreateTime);
    /// <summary>
    /// The description is built by joining three separate messages in order, with no separator
    /// added between them.
    /// </summary>
    public string LabelAutoDiscoverDesc => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_AutoDiscoverDesc) + SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_AutoDiscoverDesc_0) + SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_AutoDiscoverDesc_1);
    public string LabelAutoDiscover => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusAutoDiscover);
    public string LabelConfigureConnections => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusConfigureConnections);
    public string LabelHelp => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusHelp);
    public string LabelComputerName => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusComputerName);
    public string LabelStatus => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusStatus);
    public string LabelPopupDuration => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusPopupDuration);
    public string LabelPopupDurationTooltip => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusPopupDurationTT);
    public string LabelTraceProgram => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusProgram);
    public string LabelTraceFolder => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusTraceFolderUsed);
    public string LabelTraceFolderEmpty => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusTraceFolderIsEmpty);
    public string LabelShutdown => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusShutdown);
    public string LabelCheckForUpdates => SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_CheckVersion);
    /// <summary>
    /// Servers and LockList hand the window the shared global collections, so the grids follow
    /// whatever other code adds to or removes from them.
    /// </summary>
    public ObservableCollection<SchedulerServiceItem> Servers => Globals.g_Servers;
    /// <summary>
    /// Both accessors look up, or create if missing, the local machine's COM-bound, unencrypted
    /// service config that carries the discover-other-servers flag.
    /// </summary>
    public bool UseAutoDiscover
    {
      get => Globals.ServiceSet.clsSPIComConfig.FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerName, "", SPIStdEnumLib.MFTEnums.AgentConfig_Flags.AgentConfigFlag_DiscoverOtherServers, SPIStdEnumLib.MFTEnums.BindingTypes.BindingType_BindingCom, SPIStdEnumLib.MFTEnums.EncryptionTypes.EncryptionType_None, 0,
        SPIStdEnumLib.MFTEnums.Server_ServiceConfigsFlags.ServiceConfigsFlag_Local).DiscoverOtherServices;
      set
      {
        var c_Config = Globals.ServiceSet.clsSPIComConfig.FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerName, "", SPIStdEnumLib.MFTEnums.AgentConfig_Flags.AgentConfigFlag_DiscoverOtherServers,
          SPIStdEnumLib.MFTEnums.BindingTypes.BindingType_BindingCom, SPIStdEnumLib.MFTEnums.EncryptionTypes.EncryptionType_None, 0, SPIStdEnumLib.MFTEnums.Server_ServiceConfigsFlags.ServiceConfigsFlag_Local);
        // The XML database is written only on a real change, so re-binding the same checkbox value
        // causes no disk write.
        if (value != c_Config.DiscoverOtherServices)
        {
          c_Config.DiscoverOtherServices = value;
          Globals.ServiceSet.clsSPIComConfig.WriteXMLDatabase();
        }
      }
    }

    public ObservableCollection<LockStatusRec> LockList => Globals.g_LockList;
    /// <summary>
    /// Read by MainWindow_Closing; while false, any close request only hides the window to the
    /// tray.
    /// </summary>
    internal static bool ShutDown { get; set; }
    /// <summary>
    /// Zero marks "not loaded yet", which is why the setter refuses values of zero or below.
    /// </summary>
    private int _PopUpDisplayTime = 0;
    public int PopUpDisplayTime
    {
      get
      {
        if (_PopUpDisplayTime == 0)
        {
          // Registry.GetValue returns null when the key itself is missing, and
          // Convert.ToInt32(null) gives 0, so a missing key also ends up at the default of 4.
          _PopUpDisplayTime = Convert.ToInt32(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "PopUpDisplayTime", 4));
          // Stored values below 3 are replaced by 4. For example, a stored 2 becomes 4, while a
          // stored 10 is kept as 10.
          if (_PopUpDisplayTime < 3)
          {
            _PopUpDisplayTime = 4;
          }
        }

        return _PopUpDisplayTime;
      }
      set
      {
        // Rejects 0 and negatives so the lazy-load sentinel can never be stored; a rejected value
        // leaves both the field and the registry unchanged.
        if (value != _PopUpDisplayTime && value > 0)
        {
          _PopUpDisplayTime = value;
          Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "PopUpDisplayTime", _PopUpDisplayTime);
        }
      }
    }

    /// <summary>
    /// Null means the registry has not been read yet; after the first get the field holds a string,
    /// possibly empty.
    /// </summary>
    private string _TracePath = null;
    public string TracePath
    {
      get
      {
        if (_TracePath == null)
        {
          _TracePath = Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "TracePath", ""));
          // Normalizes a missing or blank registry value to an empty string, so later gets skip
          // the registry read.
          if ((_TracePath ?? "").Length == 0)
          {
            _TracePath = "";
          }
        }
        return _TracePath;
      }
      set
      {
        // Null in the field is compared as an empty string, so the first assignment of "" before
        // any get writes nothing.
        if (value != (_TracePath ?? ""))
        {
          _TracePath = value;
          Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "TracePath", _TracePath);
          // Pushes the new folder into the logger right away, so tracing that is already running
          // moves to the new folder.
          SPIBaseSource.cSPI.cSPILog.LogFolder = _TracePath;
        }
      }
    }

    /// <summary>
    /// A nullable bool, where null means "not read from the registry yet".
    /// </summary>
    private bool? _TraceLockStatus = null;
    public bool TraceLockStatus
    {
      get
      {
        if (_TraceLockStatus == null)
        {
          _TraceLockStatus = Convert.ToBoolean(Microsoft.Win32.Registry.GetValue(@"HKEY_CURRENT_USER\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "TraceLockStatus", false));
          if (_TraceLockStatus == null)
          {
            _TraceLockStatus = false;
          }
        }
        return Convert.ToBoolean(_TraceLockStatus);
      }
      set
      {
        // Writes when the value is first set or when it changes. Each write also starts or stops
        // the trace log, so this setter is the switch for tracing.
        if (_TraceLockStatus == null || value != _TraceLockStatus)
        {
          _TraceLockStatus = value;
          Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\\" + SPIBaseSource.cSPI.ProductRegBaseKeyWithVer, "TraceLockStatus", _TraceLockStatus);
          if (_TraceLockStatus == true)
          {
            SPIBaseSource.cSPI.cSPILog.LogStart(true, true);
          }
          else
          {
            SPIBaseSource.cSPI.cSPILog.LogStop();
          }
        }
      }
    }

    /// <summary>
    /// New class instance.  Public so forms can instantiate it
    /// </summary>
    public LockStatusWindow()
    {
      Thread.CurrentThread.Name = "Main Thread";

      // The SPIBase object must exist first, because the TracePath and TraceLockStatus getters
      // below build their registry key from its ProductRegBaseKeyWithVer.
      SPIBaseSource.cSPI = new SPIStdBaseLib.SPIBase("SyncLockStatus", (SPIStdBaseLib.SPIBase.ProductIds)ProductIds.SUSO, SPIBaseSource.SPI_ProductVersion(), SPIBaseSource.SPI_AssemblyFileVersion(), true, SPIBase.SPIProgramIds.SPIProgramLockStatus);
      SPIBaseSource.cSPI.cSPILog.StartFileNameWithDate = false;
      SPIBaseSource.cSPI.cSPILog.LogFileNamePrefix = SPIBaseSource.cSPI.ProductTracePrefix + "SyncLockStatus";
      // The folder and file-name prefix are set before LogStart, so the first trace file is
      // created in the right place with the right name.
      SPIBaseSource.cSPI.cSPILog.LogFolder = TracePath;
      if (TraceLockStatus)
      {
        SPIBaseSource.cSPI.cSPILog.LogStart(true, true);
      }

      // Created outside the try block, so a failure here is not caught by the constructor's
      // handler.
      Globals.cSPIW = new SPIBaseW(SPIBaseSource.cSPI);
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".New");
        // The theme object must exist before any handler runs, because most catch blocks in this
        // class report through g_WPFThemes.DebugNotify.
        Globals.g_WPFThemes = new WPFTheme(SPIBaseSource.cSPI, System.Windows.Application.Current, "");
        // Publishes this instance globally before InitializeComponent, so code reached during
        // start-up can find the window.
        Globals.g_LockStatusWindow = this;

        InitializeComponent();
        Globals.g_WPFThemes.SetRadTabTheme(tabStatus);

        // The window starts hidden; it is shown only from the tray menu or a double-click on the
        // icon.
        this.Hide();

        // NotifyIcon must be built before AppInit, which receives it as an argument.
        BuildNotifyIcon();   // Creates the NotifyIcon

        var c_AppInt = new SyncLockStatusAppInitialize();
        // When AppInit reports false, the window is closed. At that point SubscribeToEvents has
        // not run yet, so the Closing and Closed handlers below are not attached for that close.
        if (c_AppInt.AppInit(NotifyIcon, this.Dispatcher, Icon) == false)
        {
          this.Close();
        }
        else
        {
          // No buttons 
          this.ShowInTaskbar = false;

          // Show the icons in the notify area
          NotifyIcon.Visible = true;

          // Binding the window to itself exposes the Label, option and collection properties to
          // the XAML.
          this.DataContext = this;
        }
      }
      catch (Exception ex)
      {
        SPIBaseSource.SPI_AssertErrAttach(ex);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }

      // Runs after the try block, so the events are attached even when the start-up steps above
      // threw.
      SubscribeToEvents();
    }

    /// <summary>
    /// Form window closed event, make sure we deallocate the system tray icons
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void LockStatusWindow_Closed(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".LockStatusWindow_Closed");

        // Close the connection to the client-service network
        if (Globals.ServiceSet != null)
        {
          // The service set is disposed and cleared before the tray icon, which ends the
          // client-service connection first.
          Globals.ServiceSet.Dispose();
          Globals.ServiceSet = null;
        }

        // Close the icon in the task tray
        if (NotifyIcon != null)
        {
          // The icon is hidden before it is disposed so it leaves the notification area at once.
          NotifyIcon.Visible = false;
          NotifyIcon.Dispose();
        }
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
        // Runs after SPIExit because SPIExit still needs the object. Once it is null, any later
        // SPIEnter call in this class would throw.
        SPIBaseSource.cSPI.Dispose();
        SPIBaseSource.cSPI = null;
      }

    }

    private void MainWindow_Closing(object sender, CancelEventArgs e)
    {
      var l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".MainWindow_Closing");
        // The title-bar close button and Alt+F4 only hide the window. A real close happens only
        // after MenuShutdown_Click has set ShutDown.
        if (!ShutDown)
        {
          e.Cancel = true;
          this.Hide();
        }
        else
        {
          // Blocks the UI thread for one second during shutdown before the window actually closes.
          Thread.Sleep(1000); // Let all the pending events finish
        }
      }
      catch (Exception ex)
      {
        SPIBaseSource.SPI_AssertErrAttach(ex);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    // This sub is called when the user clicks on one of the notifyicon menu items
    private void MenuDisplayServers_Click(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".MenuServerItem_Click");
        // Check if the servers have changed 
        if (Globals.UpdateConnectionUsers())
        {
          // UpdateConnectionUsers returns true when the server list changed; status subscriptions
          // are then rebuilt before the window is shown.
          Globals.ReSubscribeToStatus();
        }

        // Show the server listing
        tabServers.IsSelected = true;
        // Visibility is set before WindowState, so a window that is both hidden and minimized
        // comes back as a normal, focused window.
        this.Visibility = Visibility.Visible;
        this.WindowState = WindowState.Normal;
        this.Activate();
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void LockStatusWindow_Loaded(object sender, RoutedEventArgs e)
    {
      var l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".LockStatusWindow_Loaded");
        Globals.g_WPFThemes.SetWindowToTheme(this);

        // Copies the themed foreground of the tab control onto each tab item so their headers
        // match the theme.
        tabLocks.Foreground = tabStatus.Foreground;
        tabServers.Foreground = tabStatus.Foreground;
        tabOptions.Foreground = tabStatus.Foreground;

        Globals.g_WPFThemes.SetRadGridviewTheme(gridActiveLocks);
        Globals.g_WPFThemes.SetRadGridviewTheme(ServerGridView);

        Globals.g_WPFThemes.SetPanelToTheme(panelOptions);
        // Moves the window inside the visible screen area, for example when a saved position falls
        // off a disconnected monitor.
        WPFScreen.FitOntoScreen(this);

        // The title is set on load from the message table rather than through a binding.
        Title = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusLockStatus);
      }
      catch (Exception ex)
      {
        SPIBaseSource.SPI_AssertErrAttach(ex);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void MainWindow_StateChanged(object sender, EventArgs e)
    {
      // Minimizing sends the window back to the tray; since ShowInTaskbar is false, a minimized
      // window would otherwise have no way back.
      if (WindowState == WindowState.Minimized)
      {
        this.Hide();
      }
    }


    private void MenuDisplayLocks_Click(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".MenuItemLocks_Click");

        // Check if the servers have changed 
        if (Globals.UpdateConnectionUsers())
        {
          Globals.ReSubscribeToStatus();
        }

        // Switch to lock tab and show the window
        tabLocks.IsSelected = true;
        // Same refresh-then-show order as MenuDisplayServers_Click, but it opens the locks tab.
        this.Visibility = Visibility.Visible;
        this.WindowState = WindowState.Normal;
        this.Activate();
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }


    private void MenuDisplayOptions_Click(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".MenuItemOptions_Click");

        // Check if the servers have changed 
        if (Globals.UpdateConnectionUsers())
        {
          Globals.ReSubscribeToStatus();
        }

        // Show the options tab
        tabOptions.IsSelected = true;
        // Same refresh-then-show order, opening the options tab.
        this.Visibility = Visibility.Visible;
        this.WindowState = WindowState.Normal;
        this.Activate();
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void MenuShutdown_Click(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".MenuItemShutdown_Click");

        // The flag must be set before Application.Shutdown, so MainWindow_Closing lets the close
        // go through instead of cancelling it.
        ShutDown = true;
        // This closes the system tray
        System.Windows.Application.Current.Shutdown();
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    /// <summary>
    /// Build the notifyicon in the system tray
    /// </summary>
    private void BuildNotifyIcon()
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".BuildNotifyIcon");

        // Goes through the NotifyIcon property, so the DoubleClick handler is attached here.
        NotifyIcon = new System.Windows.Forms.NotifyIcon();

        // Read the icon from the resources
        var l_Rm = new ResourceManager(Assembly.GetExecutingAssembly().GetName().Name + ".LockStatusResources", Assembly.GetExecutingAssembly());
        // The icon is loaded from the assembly's ".LockStatusResources" resource set. The cast
        // fails if that entry is missing or is not a System.Drawing.Icon.
        NotifyIcon.Icon = (Icon)l_Rm.GetObject("SyncLockStatus16");

        // Add the menu items for the notifyicon
        var c_MenuItemServers = new WinFormToolStripMenuItem(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusMenuServers));
        c_MenuItemServers.ToolTipText = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusMenuServersTT);
        c_MenuItemServers.Click += new EventHandler(MenuDisplayServers_Click);
        // Menu order is servers, locks, options, shutdown; each item takes its text and tooltip
        // from the message table.
        m_NotifyMenu.Items.Add(c_MenuItemServers);
        var c_MenuItemLocks = new WinFormToolStripMenuItem(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusLocks));
        c_MenuItemLocks.ToolTipText = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusLocksTT);
        c_MenuItemLocks.Click += new EventHandler(MenuDisplayLocks_Click);
        m_NotifyMenu.Items.Add(c_MenuItemLocks);
        var c_MenuItemOptions = new WinFormToolStripMenuItem(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusOptions));
        c_MenuItemOptions.ToolTipText = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusOptionsTT);
        c_MenuItemOptions.Click += new EventHandler(MenuDisplayOptions_Click);
        m_NotifyMenu.Items.Add(c_MenuItemOptions);
        var c_MenuItemShutdown = new WinFormToolStripMenuItem(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusShutdown));
        c_MenuItemShutdown.ToolTipText = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusShutdownTT);
        c_MenuItemShutdown.Click += new EventHandler(MenuShutdown_Click);
        m_NotifyMenu.Items.Add(c_MenuItemShutdown);

        // Add the menu to the icon
        NotifyIcon.ContextMenuStrip = m_NotifyMenu;

        // Make it show up in the system tray
        NotifyIcon.Visible = true;
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    /// <summary>
    /// Display Locks screen on double click
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void NotifyIcon_DoubleClick(object sender, EventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".NotifyIcon_DoubleClick");

        // Check if the servers have changed 
        if (Globals.UpdateConnectionUsers())
        {
          // A double-click behaves exactly like the locks menu item.
          Globals.ReSubscribeToStatus();
        }

        // Switch to lock tab and show the window
        tabLocks.IsSelected = true;
        this.Visibility = Visibility.Visible;
        this.WindowState = WindowState.Normal;
        this.Activate();
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }
    private void cmdHelpComm_Click(object sender, RoutedEventArgs e)
    {
      var c_StartInfo = new ProcessStartInfo("http://help.example/suresync/HelpFile_v7/#suresync/suresync_add-ons/synclockstatus/synclockstatus_client/what_is_the_synclockstatus_client.htm%3FTocPath%3DSureSync|SureSync%2520Add-ons|SyncLockStatus|SyncLockStatus%2520Client|_____1");
      Process.Start(c_StartInfo);
    }
    private void ShowHelp()
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".ShowHelp");
        // Picks the help page from the Name of the selected tab item. Any tab other than
        // tabServers or tabOptions falls to the default branch, which opens the locks page.
        switch (((Telerik.Windows.Controls.RadTabItem)tabStatus.SelectedItem).Name)
        {
          default:
            var c_StartInfo = new ProcessStartInfo("https://help.example/suresync/HelpFile_v7/#suresync/suresync_add-ons/synclockstatus/synclockstatus_client/locks.htm%3FTocPath%3DSureSync|SureSync%2520Add-ons|SyncLockStatus|SyncLockStatus%2520Client|_____4");
            Process.Start(c_StartInfo);
            break;
          case "tabServers":
            c_StartInfo = new ProcessStartInfo("https://help.example/suresync/HelpFile_v7/#suresync/suresync_add-ons/synclockstatus/synclockstatus_client/connections.htm%3FTocPath%3DSureSync|SureSync%2520Add-ons|SyncLockStatus|SyncLockStatus%2520Client|_____3");
            Process.Start(c_StartInfo);
            break;
          case "tabOptions":
            c_StartInfo = new ProcessStartInfo("https://help.example/suresync/HelpFile_v7/#suresync/suresync_add-ons/synclockstatus/synclockstatus_client/options.htm%3FTocPath%3DSureSync|SureSync%2520Add-ons|SyncLockStatus|SyncLockStatus%2520Client|_____5");
            Process.Start(c_StartInfo);
            break;
        }
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void CmdHelp_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      // Routed help command handler; the page it opens depends on the tab that is currently
      // selected.
      ShowHelp();
    }
    private void btnConnections_Click(object sender, RoutedEventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".btnConnections_Click");
        // Hands this window's icon to the shared client config before its connection dialog opens.
        Globals.g_ClientConfig.ClientAppIcon = this.Icon; // this is basis for app icon throughout client-service app
        Globals.g_ClientConfig.ConfigureConnections();

        // Searches for schedulers on a long-running background task, so the UI thread is not
        // blocked. Globals.ServiceSet is read when the task runs, not when it is queued.
        Task.Factory.StartNew(() => Globals.ServiceSet.LocateSchedulers(), TaskCreationOptions.LongRunning);
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void chkDiscover_Click(object sender, RoutedEventArgs e)
    {
      int l_ProcId = 0;
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".chkDiscover_Click");
        // Only shows an alert; the bound UseAutoDiscover setter stores the checkbox value itself.
        Globals.g_WPFThemes.DisplayAlert(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatusAutoDiscoverRestart));
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }

    private void cmdCkUpdates_Click(object sender, RoutedEventArgs e)
    {
      int l_ProcId = 0;
      string l_Result = "";
      try
      {
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + ".btnCkUpdates_Click");
        // Returns early without a network. The finally block still runs, but l_Result is still
        // empty, so no second alert appears.
        if (NetworkInterface.GetIsNetworkAvailable() == false)
        {
          Globals.g_WPFThemes.DisplayAlert(SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_UpdateNoNetwork));
          return;
        }
        // The whole window is disabled and shows a wait cursor while the version check runs. The
        // finally block restores both on success, failure or early return.
        this.IsEnabled = false;
        this.Cursor = System.Windows.Input.Cursors.Wait;
        using (var c_SPILicenseClass = new SPILicense(SPIBaseSource.cSPI))
        {
          var c_UpdateAvailable = false;
          l_Result = c_SPILicenseClass.ReportOnLatestVersion(ref c_UpdateAvailable, SPIBaseSource.SPI_ProductVersion());
        }
      }
      catch (Exception ex)
      {
        SPIBaseSource.SPI_AssertErrAttach(ex);
        // On failure the alert shows the failure message with the exception text on the next line,
        // instead of a version report.
        l_Result = SPIBaseSource.SPI_Msg((int)LockStatusMsgs.SPIMsgLockStatus_CheckVersionFailure) + Environment.NewLine + SPIStdBaseLib.SPIException.SPI_ExceptionMessage(ex);
      }
      finally
      {
        // An empty result shows nothing, which covers both the no-network return and a report that
        // came back empty.
        if (!string.IsNullOrEmpty(l_Result))
        {
          Globals.g_WPFThemes.DisplayAlert(l_Result);
        }
        this.IsEnabled = true;
        this.Cursor = System.Windows.Input.Cursors.Arrow;
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }
    }
    private void txtTracePath_LostFocus(object sender, RoutedEventArgs e)
    {
      var l_ProcId = 0;
      try
      {
        // Gets the trace name from reflection instead of a literal, so it follows the method's
        // real name.
        l_ProcId = SPIBaseSource.cSPI.SPIEnter(ModuleName + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
        // Commits the typed folder only when the box loses focus, so each keystroke does not
        // rewrite the registry or move the log folder.
        TracePath = txtTracePath.Text;
      }
      catch (Exception ex)
      {
        Globals.g_WPFThemes.DebugNotify(ex, this);
      }
      finally
      {
        SPIBaseSource.cSPI.SPIExit(l_ProcId);
      }

    }

    private bool EventsSubscribed = false;
    private void SubscribeToEvents()
    {
      // The flag makes a second call a no-op, so no handler is attached twice.
      if (EventsSubscribed) { return; }
      EventsSubscribed = true;

      this.Closed += LockStatusWindow_Closed;
      this.Closing += MainWindow_Closing;
      this.Loaded += LockStatusWindow_Loaded;
      this.StateChanged += MainWindow_StateChanged;

      // The options Shutdown button shares the tray menu's handler, so both set ShutDown and end
      // the application the same way.
      cmdShutdown.Click += MenuShutdown_Click;

      cmdHelpComm.Click += cmdHelpComm_Click;
      // Both help buttons use cmdHelpComm_Click, so each opens the same client overview page,
      // whatever tab is selected.
      cmdHelpOptions.Click += cmdHelpComm_Click;
      btnConnections.Click += btnConnections_Click;
      chkDiscover.Click += chkDiscover_Click;
      cmdCkUpdates.Click += cmdCkUpdates_Click;

      txtTracePath.LostFocus += txtTracePath_LostFocus;
    }
  }
}
