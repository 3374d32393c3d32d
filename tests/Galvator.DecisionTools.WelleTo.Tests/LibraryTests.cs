using System;
using System.IO;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.WelleTo;
using Microsoft.Win32;
using Xunit;

public class LibraryTests
{
    // Runs p_Test with the Galvator system directory pointed at a fresh folder, then puts the setting back.
    internal static void InSystemDirectory(Action<string> p_Test)
    {
        string key = @"HKEY_LOCAL_MACHINE\Software\" + (Environment.Is64BitProcess ? @"Wow6432Node\" : "") + "Galvator";
        object previous = Registry.GetValue(key, "System Directory", null);
        string dir = Path.Combine(Path.GetTempPath(), "welleto-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        Registry.SetValue(key, "System Directory", dir);
        try { p_Test(dir); }
        finally
        {
            Registry.SetValue(key, "System Directory", previous ?? "");
            Directory.Delete(dir, true);
        }
    }

    internal static readonly string s_Library = typeof(Library).Assembly.Location;

    /// <summary>Runs p_Test with the library started from an installed copy, as an application starts it.</summary>
    internal static void Started(Action p_Test)
    {
        InSystemDirectory(dir =>
        {
            File.Copy(s_Library, Path.Combine(dir, Path.GetFileName(s_Library)));
            File.WriteAllBytes(Path.Combine(dir, Environment.Is64BitProcess ? "FitLib8_x64.dll" : "FitLib8_x86.dll"), new byte[0]);
            Library.LibraryInitialize();
            try { p_Test(); }
            finally { Library.LibraryDispose(); }
        });
    }

    [Fact]
    public void StartNeedsTheInstalledCopyOfThisVersion()
    {
        InSystemDirectory(dir =>
        {
            Assert.Throws<RiskExceptionAtRiskNotInstalled>(() => Library.LibraryInitialize());
            // Another file under this library's name: its version differs.
            File.Copy(typeof(FactAttribute).Assembly.Location, Path.Combine(dir, Path.GetFileName(s_Library)));
            Assert.Throws<RiskExceptionFailureToLoadComponent>(() => Library.LibraryInitialize());
            Assert.False(Library.LibraryIsInitialized);
        });
    }

    [Fact]
    public void StartsAndStopsTheRuntime()
    {
        InSystemDirectory(dir =>
        {
            File.Copy(s_Library, Path.Combine(dir, Path.GetFileName(s_Library)));
            // The distribution engine's file; its stand-in is libFitLib8_x64.so next to the tests.
            File.WriteAllBytes(Path.Combine(dir, Environment.Is64BitProcess ? "FitLib8_x64.dll" : "FitLib8_x86.dll"), new byte[0]);
            Library.LibraryInitialize();
            Assert.True(Library.LibraryIsInitialized);
            Assert.True(Galvator.DT.Core.FitLib.LibraryIsInitialized);
            Library.LibraryDispose();
            Assert.False(Library.LibraryIsInitialized);
            Assert.False(Galvator.DT.Core.FitLib.LibraryIsInitialized);
        });
    }
}
