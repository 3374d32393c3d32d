/*
 * Gathers a snapshot of this machine into an EnvironmentData: operating system, CPU, memory and
 * device identity. Collect reads the registry through ReadMachineValue and the kernel through
 * CollectMemoryGigabytes, and both return null when not running on Windows, so those fields stay
 * empty elsewhere. ToArchitecture maps the runtime's architecture enum to the contract's enum for
 * both Collect and CollectProcessArchitecture.
 */
using System;
using System.Globalization;
using System.Runtime.InteropServices;
using Cydavio.Telemetry.DataContracts;
using Cydavio.Telemetry.DataContracts.KnownValues;
using Microsoft.Win32;
using OSArch = System.Runtime.InteropServices.Architecture;

namespace Cydavio.Telemetry.Client.CSharp.WindowsHelpers
{
  /// <summary>
  /// Reads the environment of this machine; values Windows keeps in the registry or the kernel are
  /// left null elsewhere.
  /// </summary>
  public static class WindowsEnvironmentData
  {
    public static EnvironmentData Collect()
    {
      // Both paths are under HKEY_LOCAL_MACHINE; CentralProcessor\0 is the first processor, whose
      // values stand for the whole CPU here.
      const string cpuKey = @"HARDWARE\DESCRIPTION\System\CentralProcessor\0", biosKey = @"HARDWARE\DESCRIPTION\System\BIOS";
      // Read once because the vendor chain below tests it up to three times.
      var vendorId = ReadMachineValue(cpuKey, "VendorIdentifier");
      // OsName is null on any platform other than the three tested. The vendor tests run in order
      // Intel, AMD, Qualcomm on case-insensitive substrings, so AuthenticAMD gives CpuVendor.AMD,
      // and an unmatched identifier is passed on as the raw string.
      return new EnvironmentData
      {
        OsName = RuntimeInformation.IsOSPlatform(OSPlatform.Windows) ? OsName.Windows
          : RuntimeInformation.IsOSPlatform(OSPlatform.OSX) ? OsName.MacOS
          : RuntimeInformation.IsOSPlatform(OSPlatform.Linux) ? OsName.Linux : (OsName?)null,
        OsVersion = Environment.OSVersion.Version.ToString(),
        OsLanguageCode = CultureInfo.InstalledUICulture.Name,
        // VendorIdentifier holds the CPUID string, e.g. GenuineIntel or AuthenticAMD.
        CpuVendor = vendorId == null ? null
          : vendorId.IndexOf("Intel", StringComparison.OrdinalIgnoreCase) >= 0 ? CpuVendor.Intel
          : vendorId.IndexOf("AMD", StringComparison.OrdinalIgnoreCase) >= 0 ? CpuVendor.AMD
          : vendorId.IndexOf("Qualcomm", StringComparison.OrdinalIgnoreCase) >= 0 ? CpuVendor.Qualcomm : vendorId,
        CpuModel = ReadMachineValue(cpuKey, "ProcessorNameString")?.Trim(),
        CpuArchitecture = ToArchitecture(RuntimeInformation.OSArchitecture),
        CpuCores = Environment.ProcessorCount,
        DeviceMemory = CollectMemoryGigabytes(),
        DeviceVendor = ReadMachineValue(biosKey, "SystemManufacturer"),
        DeviceModel = ReadMachineValue(biosKey, "SystemProductName"),
        DeviceId = ReadMachineValue(@"SOFTWARE\Microsoft\Cryptography", "MachineGuid")
      };
    }

    /// <summary>
    /// Unlike Collect, which reports the OS architecture, this reports the current process, so a
    /// 32-bit process on 64-bit Windows gets x86 here and x86_64 from Collect.
    /// </summary>
    public static Cydavio.Telemetry.DataContracts.KnownValues.Architecture? CollectProcessArchitecture()
      => ToArchitecture(RuntimeInformation.ProcessArchitecture);

    private static Cydavio.Telemetry.DataContracts.KnownValues.Architecture? ToArchitecture(OSArch arch)
    {
      // Any other runtime value, such as Wasm or S390x, has no contract counterpart and gives
      // null.
      switch (arch)
      {
        case OSArch.X86: return Cydavio.Telemetry.DataContracts.KnownValues.Architecture.x86;
        case OSArch.X64: return Cydavio.Telemetry.DataContracts.KnownValues.Architecture.x86_64;
        case OSArch.Arm: return Cydavio.Telemetry.DataContracts.KnownValues.Architecture.ARM32;
        case OSArch.Arm64: return Cydavio.Telemetry.DataContracts.KnownValues.Architecture.ARM64;
        default: return null;
      }
    }

    /// <summary>
    /// Returns null when not on Windows, when the key or value is missing, when the value is not a
    /// string, or when the read throws.
    /// </summary>
    private static string ReadMachineValue(string subKey, string name)
    {
      if (!RuntimeInformation.IsOSPlatform(OSPlatform.Windows)) return null;
      try
      {
        // The 64-bit view makes a 32-bit process read the same keys as a 64-bit one instead of the
        // redirected WOW6432Node copies.
        using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(subKey))
          return key?.GetValue(name) as string;
      }
      catch (Exception)
      {
        // Unreadable keys leave the value out, as the contract allows.
        return null;
      }
    }

    /// <summary>
    /// Sequential layout keeps the fields in the order the native MEMORYSTATUSEX structure
    /// declares, which the call relies on.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    private struct MEMORYSTATUSEX
    {
      public uint dwLength, dwMemoryLoad;
      public ulong ullTotalPhys, ullAvailPhys, ullTotalPageFile, ullAvailPageFile, ullTotalVirtual, ullAvailVirtual, ullAvailExtendedVirtual;
    }

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern bool GlobalMemoryStatusEx(ref MEMORYSTATUSEX buffer);

    /// <summary>
    /// Installed physical memory in GB, one decimal.
    /// </summary>
    private static double? CollectMemoryGigabytes()
    {
      if (!RuntimeInformation.IsOSPlatform(OSPlatform.Windows)) return null;
      // GlobalMemoryStatusEx requires dwLength to hold the structure's size before the call.
      var status = new MEMORYSTATUSEX { dwLength = (uint)Marshal.SizeOf(typeof(MEMORYSTATUSEX)) };
      // 1073741824 is 2^30 bytes per gigabyte, so 17179869184 bytes gives 16.0; a failed call
      // gives null instead of a zero.
      return GlobalMemoryStatusEx(ref status) ? Math.Round(status.ullTotalPhys / 1073741824.0, 1) : (double?)null;
    }
  }
}
