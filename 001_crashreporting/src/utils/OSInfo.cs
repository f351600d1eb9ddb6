/*
 * Detects the Windows edition once, in the static constructor, from GetVersionEx data and
 * Environment values. It exposes the result as static properties, with Name and VersionString
 * building readable labels from OSType and the service pack numbers. Editions it cannot match
 * become OSType.Other.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using crashreporting.jetbrains.annotations;

namespace crashreporting.utils
{
  [PublicAPI]
  public static class OSInfo
  {
    // get system metric
    [DllImport("user32.dll")]
    private static extern int GetSystemMetrics(int smIndex);

    // get OS Version info
    [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
    private static extern bool GetVersionEx([In, Out] OSVERSIONINFOEX osVersionInfoEx);

    // constants as in WinUser.h
    private const int SM_SERVERR2 = 89;

    /// <summary>
    /// ProductType values counted as server. Any other value is treated as a workstation.
    /// </summary>
    private const byte VER_NT_DOMAIN_CONTROLLER = 2;
    private const byte VER_NT_SERVER = 3;

    /// <summary>
    /// SuiteMask bit used to recognise Windows Home Server.
    /// </summary>
    private const ushort VER_SUITE_WH_SERVER = 0x00008000;

    static OSInfo()
    {
      var versionInfo = new OSVERSIONINFOEX();
      // The success result is ignored, so the code relies on whatever the struct holds afterwards.
      GetVersionEx(versionInfo);

      IsServerOS = versionInfo.ProductType == VER_NT_DOMAIN_CONTROLLER || versionInfo.ProductType == VER_NT_SERVER;
      Is64BitOS = Environment.Is64BitOperatingSystem;
      ServicePackMajorVersion = versionInfo.ServicePackMajor;
      ServicePackMinorVersion = versionInfo.ServicePackMinor;

      // Must come after IsServerOS and Is64BitOS are assigned, because DetermineOSType reads both.
      OSType = DetermineOSType(versionInfo);
    }

    [PublicAPI]
    public static string Name
    {
      get
      {
        switch (OSType)
        {
          case OSType.WinXP:
            return "Windows XP";
          case OSType.WinVista:
            return "Windows Vista";
          case OSType.Win7:
            return "Windows 7";
          case OSType.Win8:
            return "Windows 8";
          case OSType.WinServ2003:
            return "Windows Server 2003";
          case OSType.WinServ2003R2:
            return "Windows Server 2003 R2";
          case OSType.WinHomeServer:
            return "Windows Home Server";
          case OSType.WinServ2008:
            return "Windows Server 2008";
          case OSType.WinServ2008R2:
            return "Windows Server 2008 R2";
          case OSType.WinServ2012:
            return "Windows Server 2012";
        }
        // Reached for Other and any enum value without a case, yielding the enum member's name.
        return OSType.ToString();
      }
    }

    [PublicAPI]
    public static OSType OSType { get; private set; }

    [PublicAPI]
    public static bool Is64BitOS { get; private set; }

    [PublicAPI]
    public static bool IsServerOS { get; private set; }

    [PublicAPI]
    public static int ServicePackMajorVersion { get; private set; }

    [PublicAPI]
    public static int ServicePackMinorVersion { get; private set; }

    [PublicAPI]
    public static string VersionString
    {
      get
      {
        // Unrecognised systems fall back to the runtime's version string plus the bitness in
        // parentheses.
        if (OSType == OSType.Other)
          return string.Format("{0} ({1} bit)", Environment.OSVersion.VersionString,
            Environment.Is64BitOperatingSystem ? 64 : 32);

        var sb = new StringBuilder();
        sb.Append(Name);
        if (Is64BitOS)
          sb.Append(" x64");

        // For example, Windows 7 64-bit with service pack 1.0 gives "Windows 7 x64 SP1". Service
        // pack 2.1 would append "SP2.1", and 0.0 appends nothing.
        if (ServicePackMajorVersion != 0)
        {
          sb.Append(" SP").Append(ServicePackMajorVersion);
          if (ServicePackMinorVersion != 0)
            sb.Append('.').Append(ServicePackMinorVersion);
        }

        return sb.ToString();
      }
    }

    private static OSType DetermineOSType(OSVERSIONINFOEX versionInfo)
    {
      // Non-NT platforms are never classified further.
      if (Environment.OSVersion.Platform != PlatformID.Win32NT)
        return OSType.Other;
      var major = Environment.OSVersion.Version.Major;
      // ReSharper disable SwitchStatementMissingSomeCases
      switch (major)
      {
        case 5:
          switch (Environment.OSVersion.Version.Minor)
          {
            case 1:
              return OSType.WinXP;
            case 2:
              // Version 5.2 is shared by 64-bit XP and the Server 2003 family. A 32-bit non-server
              // 5.2 matches neither branch and ends as Other.
              if (!IsServerOS && Is64BitOS)
                return OSType.WinXP;
              else if (IsServerOS)
              {
                // The Home Server suite bit is tested before the R2 metric, so it takes
                // precedence.
                if ((versionInfo.SuiteMask & VER_SUITE_WH_SERVER) != 0)
                  return OSType.WinHomeServer;
                if (GetSystemMetrics(SM_SERVERR2) != 0)
                  return OSType.WinServ2003R2;
                return OSType.WinServ2003;
              }
              break;
          }
          break;
        // Minors 0 to 2 of major 6 map to a client or server name by the server flag. Other
        // minors, and other majors, give Other.
        case 6:
          switch (Environment.OSVersion.Version.Minor)
          {
            case 0:
              if (!IsServerOS)
                return OSType.WinVista;
              else
                return OSType.WinServ2008;
            case 1:
              if (!IsServerOS)
                return OSType.Win7;
              else
                return OSType.WinServ2008R2;
            case 2:
              if (!IsServerOS)
                return OSType.Win8;
              else
                return OSType.WinServ2012;
          }
          break;
      }
      // ReSharper restore SwitchStatementMissingSomeCases

      return OSType.Other;
    }

    /// <summary>
    /// Managed mirror of the native version structure. Sequential layout and this exact field order
    /// must match the native one, and CharSet.Auto keeps the string width consistent with the
    /// GetVersionEx import.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    private class OSVERSIONINFOEX
    {
#pragma warning disable 169
      [UsedImplicitly]
      public int OSVersionInfoSize;
      [UsedImplicitly]
      public int MajorVersion;
      [UsedImplicitly]
      public int MinorVersion;
      [UsedImplicitly]
      public int BuildNumber;
      [UsedImplicitly]
      public int PlatformId;

      /// <summary>
      /// Inline fixed buffer of 128 characters holding the service pack text.
      /// </summary>
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] [UsedImplicitly]
      public string CSDVersion;

      [UsedImplicitly]
      public short ServicePackMajor;
      [UsedImplicitly]
      public short ServicePackMinor;
      [UsedImplicitly]
      public ushort SuiteMask;
      [UsedImplicitly]
      public byte ProductType;
      [UsedImplicitly]
      public byte Reserved;
#pragma warning restore 169

      public OSVERSIONINFOEX()
      {
        // The size field must hold the marshalled size before the call, because the API uses it to
        // tell which structure variant it received.
        OSVersionInfoSize = Marshal.SizeOf(this);
      }
    }
  }
}
