/*
 * Loading takes two steps. It loads the dependency DLL first, then the main DLL for the process
 * bitness. Each file must exist and load, or PalNeuralExceptionFailureToLoadComponent is thrown
 * and the init routine is never called. Freeing acts only when the main handle was set.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Loads the PalFlex native libraries from the Galvator system directory and initializes them.
	/// </summary>
	internal static class PalFlexLib
	{
		[DllImport("Kernel32.dll")] private static extern IntPtr LoadLibrary(string dllPath);
		[DllImport("Kernel32.dll")] private static extern bool FreeLibrary(IntPtr libraryHandle);

		/// <summary>
		/// Handle of the main DLL; it stays zero until that DLL loads, which is what
		/// FreePalFlexLibrary tests.
		/// </summary>
		static IntPtr m_PalFlexLibHandle;

		[DllImport("PalFlex8_x86.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
		private static extern void PFX5_InitLibraryVB();

		[DllImport("PalFlex8_x86.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
		private static extern void PFX5_FreeLibraryVB();


		public static void LoadPalFlexLibrary()
		{
			string palFlexPath = Utilities.GetGalvatorSystemDirectory();
			IntPtr dllHandle = IntPtr.Zero;

			// load the 'FNP' library, required for all versions
			string dllPath = palFlexPath + "\\" + "PalFlex8_x86_libFNP.DLL";
			if (!System.IO.File.Exists(dllPath))
				throw new PalNeuralExceptionFailureToLoadComponent("The file " + dllPath + " is required, but it is missing");
			// The dependency is loaded first, so the main DLL can find it already in the process.
			dllHandle = LoadLibrary(dllPath);
			if (dllHandle == IntPtr.Zero)
				throw new PalNeuralExceptionFailureToLoadComponent("The attempt to load " + dllPath + " failed.");

			// load the appropriate PalFlex library
			string platformStr = Environment.Is64BitProcess ? "64" : "86";
			dllPath = palFlexPath + "\\" + "PalFlex8_x" + platformStr + ".DLL";
			if (!System.IO.File.Exists(dllPath))
				throw new PalNeuralExceptionFailureToLoadComponent("The file " + dllPath + " is required, but it is missing");
			m_PalFlexLibHandle = LoadLibrary(dllPath);
			if (m_PalFlexLibHandle == IntPtr.Zero)
				throw new PalNeuralExceptionFailureToLoadComponent("The attempt to load " + dllPath + " failed.");

			// initialize PalFlex library
			PFX5_InitLibraryVB();
		}


		public static void FreePalFlexLibrary()
		{
			if (m_PalFlexLibHandle != IntPtr.Zero)
			{
				// The library's own release routine runs before the module is unloaded, while its
				// code is still mapped.
				PFX5_FreeLibraryVB();
				FreeLibrary(m_PalFlexLibHandle);
			}
		}
	}
}
