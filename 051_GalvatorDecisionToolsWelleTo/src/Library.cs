/*
 * Guards initialization and disposal of the Risk runtime behind the LibraryIsInitialized flag,
 * after checking that a file with this assembly's name and exact file version exists in the
 * directory returned by Utilities.GetGalvatorSystemDirectory. A static LibraryLogger, built in the
 * static constructor, records each step when logging is on. Callers run LibraryInitialize before
 * use and LibraryDispose afterwards, and each skips its work when the flag already shows the
 * target state. Both rethrow RiskException as it is and wrap any other exception in
 * RiskExceptionOther.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using Galvator.DecisionTools.RiskCustomRuntime;

namespace Galvator.DecisionTools.WelleTo
{
    public static class Library
    {
        static internal LibraryLogger Logger = null;
        static internal bool Is64BitProcess = Environment.Is64BitProcess;

        static Library()
        {
                 // The log name joins "WelleTo" with the major part of this assembly's file
                 // version, so major version 8 gives WelleTo8, and LibraryLogger writes to
                 // WelleTo8.log in TEMP.
                 Logger = new LibraryLogger("WelleTo" + LibraryInfo.FileMajorPart);
        }

        /// <summary>
        /// Set to true only after Risk.LibraryInitialize returns and to false only after
        /// Risk.LibraryDispose returns, so a call that throws leaves the flag unchanged.
        /// </summary>
        public static bool LibraryIsInitialized { get; internal set; }

        public static bool LibraryLoggingEnabled {
            get { return Logger.LoggingOn; }
        } //LibraryLoggingEnabled

        public static FileVersionInfo LibraryInfo {
            // Reads the version info from disk on every access instead of caching it.
            get { return FileVersionInfo.GetVersionInfo(LibraryLocation); }
        } //LibraryInfo

        public static string LibraryLocation {
            get { return Assembly.GetExecutingAssembly().Location; }
        } //LibraryLocation

        public static string LibraryTempLocation {
            // Environment.GetEnvironmentVariable returns null when TEMP is not set.
            get { return Environment.GetEnvironmentVariable("TEMP"); }
        } //LibraryTempLocation



        public static void LibraryInitialize()
        {
            try
            {
                if (!LibraryIsInitialized)
                {
					string executionFilePath = Assembly.GetExecutingAssembly().Location;
					string executionFileVersion = FileVersionInfo.GetVersionInfo(executionFilePath).FileVersion;
					// Builds the path of the file with this assembly's file name inside the system
					// directory, which is the copy whose presence and version are checked next.
					string galvatorFilePath = Utilities.GetGalvatorSystemDirectory() + "\\" + System.IO.Path.GetFileName(executionFilePath);

					if (!System.IO.File.Exists (galvatorFilePath)) {
						throw new RiskExceptionAtRiskNotInstalled ("The file " + galvatorFilePath + " is required to run GalvatorCustomRuntime, but it is missing.");
					} //if !File.Exists

					// The versions are compared as exact strings, so any difference in the
					// FileVersion text fails the check.
					if (!FileVersionInfo.GetVersionInfo(galvatorFilePath).FileVersion.Equals(executionFileVersion)) {
						throw new RiskExceptionFailureToLoadComponent ( System.IO.Path.GetFileName(executionFilePath) + " version doesn't match the version of the same file in: " + Utilities.GetGalvatorSystemDirectory().ToString());
					} //if FileVersion.Equals

                    // Logging starts only after both file checks pass, so a failed check leaves no
                    // entry line in the log.
                    Logger.WriteLine("WelleTo.LibraryInitialize: entering");

                    Logger.WriteLine("About to call  Galvator.DecisionTools.RiskCustomRuntime.Risk.LibraryInitialize()");
                    Risk.LibraryInitialize();
                    Logger.WriteLine("Galvator.DecisionTools.RiskCustomRuntime.Risk.LibraryInitialize() returned.");

                    LibraryIsInitialized = true;

                    Logger.WriteLine("WelleTo.LibraryInitialize: exiting");

                    Logger.WriteLine("WelleTo libraries initialized:");


                } //if()
            } //try
            catch (Exception exc)
            {
                // RiskException types pass through unchanged so callers still see the specific
                // failure, and all other exceptions are wrapped.
                if (exc is RiskException)
                {
                    throw exc;
                }
                else
                {
                    throw new RiskExceptionOther(exc);
                }
            } //catch (exc)

        }


        public static void LibraryDispose()
        {
            try
            {
                if (LibraryIsInitialized)
                {
                    Logger.WriteLine("WelleTo.LibraryDispose: entering");


                    Logger.WriteLine("About to call Galvator.DecisionTools.RiskCustomRuntime.Risk.LibraryDispose()");
                    Risk.LibraryDispose();
                    Logger.WriteLine("Galvator.DecisionTools.RiskCustomRuntime.Risk.LibraryDispose() returned");
                    LibraryIsInitialized = false;

                    Logger.WriteLine("WelleTo.LibraryDispose: exiting");


                } //if()
                return; ;
            } //try
            catch (Exception exc)
            {
                if (exc is RiskException)
                {
                    throw exc;
                }
                else
                {
                    throw new RiskExceptionOther(exc);
                }
            } //catch (exc)
            finally
            {
                // Runs even when disposal throws or the library was never initialized, so the log
                // opens whenever logging is on.
                if (LibraryLoggingEnabled)
                {
                    Logger.ShowLog();
                }//if (LibraryLoggingEnabled)
            } //finally
        } //LibraryDispose()
    } //class
} //namespace
