using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	// For use in the neural nets program.
    /// <exclude/>
	internal class PalAuthorization
	{		
		#region DllImports
		/// <summary>
		/// Loading AthLib32.dll by full path first means the later DllImport calls bind to the
		/// module already in memory under that name.
		/// </summary>
		[DllImport("kernel32", EntryPoint="LoadLibraryA", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int LoadLibrary(string lpLibFileName);
		[DllImport("kernel32", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int FreeLibrary(int hLibModule);
		[DllImport("AthLib32.dll", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int	ATH_Run4(int	parentHwnd, string keyedFilePath, int callerID, short	reasonForCalling, int	languageID);
		[DllImport("AthLib32.dll", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int	ATH_GetEdition(string	keyPath, ref short Edition);
		[DllImport("AthLib32.dll", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int	ATH_GetLimitations(string	keyPath, ref short Limitations);
		[DllImport("AthLib32.dll", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
		private static extern int	ATH_GetProductType(string keyPath, ref short productType);
		#endregion

		#region Constants

		// "Constants" used by AthLib32.

		private const short		ATH_RUN_MODE_BOOTUP					= 0;
		private const short		ATH_RUN_MODE_USE					= 1;
		private const short		ATH_RUN_MODE_MANUAL					= 2;
		private const short		ATH_RUN_MODE_POLL					= 3;
		private const short		ATH_RUN_MODE_SHUTDOWN				= 4;

		private const short		ATH_NO_BUY_TRIAL2_TYPE				= 0;
		private const short		ATH_NO_BUY_TRIAL_TYPE				= 1;
		private const short		ATH_BETA_TYPE						= 2;
		private const short		ATH_BOUGHT_TYPE						= 3;
		private const short		ATH_COURSE_TYPE						= 4;
		private const short		ATH_PATCH_TYPE						= 5;
		private const short		ATH_DEMO_DISTRIBUTION_TYPE			= 6;
		private const short		ATH_NO_CHECKING_TYPE				= 8;
		private const short		ATH_CAN_BUY_TRIAL_TYPE				= 9;
		private const short		ATH_BOOK_TYPE						= 10;

		private const short		ATH_LIMITATION_STUDENT_WATERMARK	= 2;
		private const short		ATH_LIMITATION_MODEL_SIZE			= 4;

		/// <summary>
		/// An AthLib32 call succeeds when its return value is an exact multiple of this number, so
		/// 0 and 144846 pass and 72424 fails.
		/// </summary>
		private const int		ATH_MAGIC_NUMBER					= 72423;

		#endregion

		#region Private member data

		private int			m_AthLibraryHandle = 0;

		private string					m_KeyedFile;
		private	PalLanguageID			m_LanguageID			= PalLanguageID.PalDefaultLanguage;
		private	PalApplicationEdition	m_Edition				= PalApplicationEdition.PalStandardEdition;
		private bool					m_TrialVersion			= false;
		private bool					m_StudentWatermark		= false;
		private bool					m_LimitedModelSize		= false;

		#endregion

		#region Public enums

		// Application Editions: Identical to those used by Authorization
		internal enum PalApplicationEdition : int
		{
			PalStandardEdition		= 0,
			PalProfessionalEdition	= 1,
			PalIndustrialEdition	= 2
		};

	   // Language identifiers
		internal enum PalLanguageID : int
		{
			PalDefaultLanguage		= 0,
			PalGermanLanguage		= 7,
			PalEnglishLanguage		= 9,
			PalSpanishLanguage		= 10,
			PalFrenchLanguage		= 12,
			PalItalianLanguage		= 16,
			PalJapaneseLanguage		= 17
		};
		#endregion

		#region private functions
		
		/// <summary>
		/// Called from the finalizer, so any exception is swallowed. Zeroing the handle makes a
		/// second call a no-op.
		/// </summary>
		private void FreeAthLib()
		{
			try
			{
				if (m_AthLibraryHandle != 0)
				{
					FreeLibrary(m_AthLibraryHandle);
					m_AthLibraryHandle = 0;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// The native library is released only when the finalizer runs; no Dispose path is shown.
		/// </summary>
		~PalAuthorization()
		{
			FreeAthLib();
		}

		private void CacheAuthorizationInformation()
		{

			// One variable is reused for all three queries. Each ref call overwrites it, so no
			// value carries over from the previous call.
			short cachedValue	= 0;

			// Set the application edition
			CheckAthLibReturnValue(ATH_GetEdition(m_KeyedFile, ref cachedValue));
			m_Edition = (PalApplicationEdition) cachedValue;
			
			// Set the trial version flag
			CheckAthLibReturnValue(ATH_GetProductType(m_KeyedFile, ref cachedValue));
			// Only the three trial product types set the trial flag; every other type, including
			// unknown values, counts as non-trial.
			m_TrialVersion = ((cachedValue == ATH_NO_BUY_TRIAL2_TYPE) || 
							  (cachedValue == ATH_NO_BUY_TRIAL_TYPE) ||
							  (cachedValue == ATH_CAN_BUY_TRIAL_TYPE)
							 );
			
			
			// Set the student and limited model size flags
			CheckAthLibReturnValue(ATH_GetLimitations(m_KeyedFile, ref cachedValue));
			// Limitations is a bit mask, so both flags can be set at once. A value of 6 sets the
			// watermark and the model-size flag.
			m_StudentWatermark = ((cachedValue & ATH_LIMITATION_STUDENT_WATERMARK) != 0);
			m_LimitedModelSize = ((cachedValue & ATH_LIMITATION_MODEL_SIZE) != 0);
		}

		#endregion

		#region internal member data accessor functions

		internal PalApplicationEdition Edition
		{
			get { return m_Edition; }
		}

		internal bool TrialVersion
		{
			get { return m_TrialVersion; }
		}

		internal bool StudentWatermark
		{
			get { return m_StudentWatermark; }
		}

		internal bool LimitedModelSize
		{
			get { return m_LimitedModelSize; }
		}

		#endregion

		#region member functions

		internal void Initialize(string	p_KeyedFile, PalLanguageID p_LanguageID)
		{
			// The default language becomes English before validation, so the native calls never
			// receive 0 from here.
			if (p_LanguageID == PalLanguageID.PalDefaultLanguage)
				p_LanguageID = PalLanguageID.PalEnglishLanguage;

			// Check p_KeyedFile and p_LanguageID
			if (p_KeyedFile == "")
				throw new Exception("KeyedFile");

			CheckLanguageArgument(p_LanguageID, "LanguageID");
			
			// The library path comes from the system directory plus the file name, not from the
			// DLL search order.
			string athLib32 = Utilities.GetGalvatorSystemDirectory() + "\\" + "AthLib32.dll";
			// The library is loaded explicitly from the system directory.

			m_AthLibraryHandle = LoadLibrary(athLib32);
			// On failure this throws before the keyed file or language is stored, so the object
			// keeps its defaults.
			if (m_AthLibraryHandle == 0)
				throw new Exception("Could not load AthLib32.dll");

			// Set internal members
			m_KeyedFile	= p_KeyedFile;
			m_LanguageID = p_LanguageID;

			// Cache authorization information, including
			//	Application Edition (Standard, Pro, or Industrial)
			//	TrialVersion Flag
			//	Student Watermark Flag
			//	Limited Model Size Flag
			CacheAuthorizationInformation();
		}

		// Authorizes the application whenever the application is launched.
		// Return true if we are authorized, false if we are not authorized.
		internal bool AuthorizeProgramLaunch(int callerID, int parentHwnd)
		{
			// Launch succeeds only if the return value is a multiple of the magic number. The
			// recache below can throw, in which case the result is never returned.
			bool isAuthorized = ((ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_BOOTUP, Convert.ToInt32(m_LanguageID))
								 % ATH_MAGIC_NUMBER) == 0);

			// Whenever the authorization mechanism is called, the
			// authorization information changes, so we need to recache it.
			CacheAuthorizationInformation();
			
			return isAuthorized;
		}

		// Useful function that an application can call in main processing loops.
		// Returns true if we are authorized.
		internal bool AuthorizeProgramUsage(int callerID, int parentHwnd)
		{
			// Same success rule as launch, but in use mode, so this can be called repeatedly from
			// a processing loop.
			bool isAuthorized =((ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_USE, Convert.ToInt32(m_LanguageID))
								% ATH_MAGIC_NUMBER) == 0);

			// Whenever the authorization mechanism is called, the
			// authorization information changes, so we need to recache it.
			CacheAuthorizationInformation();
			
			return isAuthorized;
		}
  
		// Brings up the authorization dialog.
		internal void ShowAuthorizationDialog(int callerID, int parentHwnd)
		{
			// The dialog's return value is ignored. Only the recached flags show what changed.
			ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_MANUAL, Convert.ToInt32(m_LanguageID));

			// Whenever the authorization mechanism is called, the
			// authorization information changes, so we need to recache it.
			CacheAuthorizationInformation();
		}

		// Terminates single seat licenses
		internal void AuthorizeProgramShutdown(int callerID)
		{
			// No parent window is passed and nothing is recached, because the object is not
			// expected to be queried after shutdown.
			ATH_Run4(0, m_KeyedFile, callerID, ATH_RUN_MODE_SHUTDOWN, Convert.ToInt32(m_LanguageID));
		}

		#endregion

		#region Utilities

		// If theReturnValue % ATH_MAGIC_NUMBER == 0, then a call was successful
		private void CheckAthLibReturnValue(int theReturnValue)
		{
			if ((theReturnValue % ATH_MAGIC_NUMBER) != 0)
			{
				throw new Exception("Error while calling authorization-related method.");
			}
		}

	
		/// <summary>
		/// Accepts only the listed language ids, including default. Any other integer cast to the
		/// enum throws, with the argument name as the message.
		/// </summary>
		private void CheckLanguageArgument(PalLanguageID whichLanguage, String argumentName) 
		{
			switch (whichLanguage)
			{ 
				case PalLanguageID.PalDefaultLanguage:
				case PalLanguageID.PalGermanLanguage:
				case PalLanguageID.PalEnglishLanguage:
				case PalLanguageID.PalSpanishLanguage:
				case PalLanguageID.PalFrenchLanguage:
				case PalLanguageID.PalItalianLanguage:
				case PalLanguageID.PalJapaneseLanguage:
					break;
				default: 
				{
					throw new Exception(argumentName);
				}
			}
		}
		#endregion
	}
}
