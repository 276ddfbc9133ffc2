// Stand-in for the maker's SPIStdBaseWLib, which is not available: only the members this project
// calls (the local machine's name, SPIBaseW's user name and memory helpers, and the WNet
// declarations of mpr.dll that the tray client uses on Windows).
using System;
using System.Runtime.InteropServices;
using System.Text;
using SPIStdBaseLib;

namespace SPIStdBaseWLib
{
    public sealed class MachineName
    {
        private static readonly Lazy<MachineName> s_LocalMachine = new Lazy<MachineName>(() => new MachineName(Environment.MachineName));

        private MachineName(string computerName)
        {
            ComputerName = computerName;
            ComputerNameUpper = computerName.ToUpperInvariant();
        }

        public static MachineName LocalMachine => s_LocalMachine.Value;
        public string ComputerName { get; }
        public string ComputerNameUpper { get; }
    }

    public class SPIBaseW
    {
        private readonly SPIBase _Spi;

        public SPIBaseW(SPIBase spi)
        {
            _Spi = spi;
        }

        // The current user and the machine, e.g. "DOMAIN\user on MACHINE".
        public static string UserAndMachineNames => Environment.UserDomainName + "\\" + Environment.UserName + " on " + Environment.MachineName;

        public IntPtr SPI_MemoryAllocate(int size)
        {
            return Marshal.AllocHGlobal(size);
        }

        public void SPI_MemoryFree(ref IntPtr memory)
        {
            if (memory == IntPtr.Zero) return;
            Marshal.FreeHGlobal(memory);
            memory = IntPtr.Zero;
        }
    }

    public static class WinAPIs
    {
        public const int RESOURCE_CONNECTED = 1;
        public const int ERROR_EXTENDED_ERROR = 1208;

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct NETRESOURCE
        {
            public int dwScope;
            public int dwType;
            public int dwDisplayType;
            public int dwUsage;
            public string lpLocalName;
            public string lpRemoteName;
            public string lpComment;
            public string lpProvider;

            public override string ToString()
            {
                return string.Format("NETRESOURCE Scope={0}, Type={1}, DisplayType={2}, Usage={3}, LocalName={4}, RemoteName={5}, Comment={6}, Provider={7}",
                    dwScope, dwType, dwDisplayType, dwUsage, lpLocalName, lpRemoteName, lpComment, lpProvider);
            }
        }

        [DllImport("mpr.dll", CharSet = CharSet.Auto)]
        public static extern int WNetOpenEnum(int dwScope, int dwType, int dwUsage, ref NETRESOURCE lpNetResource, ref IntPtr lphEnum);

        [DllImport("mpr.dll", CharSet = CharSet.Auto)]
        public static extern int WNetEnumResource(IntPtr hEnum, ref int lpcCount, IntPtr lpBuffer, ref int lpBufferSize);

        [DllImport("mpr.dll", CharSet = CharSet.Auto)]
        public static extern int WNetGetLastError(ref int lpError, StringBuilder lpErrorBuf, int nErrorBufSize, StringBuilder lpNameBuf, int nNameBufSize);

        [DllImport("mpr.dll", CharSet = CharSet.Auto)]
        public static extern int WNetGetUser(string lpName, StringBuilder lpUserName, ref int lpnLength);

        [DllImport("mpr.dll")]
        public static extern int WNetCloseEnum(IntPtr hEnum);
    }
}
