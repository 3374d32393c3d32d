/*
 * Wraps the native authorization DLL. Initialize must come first: it maps the default language to
 * English, checks its arguments, loads the DLL by full path from the system directory and fills
 * the cache. Every native result counts as success only when it divides evenly by
 * ATH_MAGIC_NUMBER. The finalizer frees the handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Loads the authorization library from the Galvator system directory and caches edition,
	/// trial, watermark and model-size flags. Each call that runs the library refreshes that cache
	/// afterwards.
	/// </summary>
	internal class PalAuthorization
{
	/// <summary>
	/// Run-mode values passed to ATH_Run4 as reasonForCalling.
	/// </summary>
	private const short ATH_RUN_MODE_BOOTUP = 0;
	private const short ATH_RUN_MODE_USE = 1;
	private const short ATH_RUN_MODE_MANUAL = 2;
	private const short ATH_RUN_MODE_POLL = 3;
	private const short ATH_RUN_MODE_SHUTDOWN = 4;

	/// <summary>
	/// Product type codes from ATH_GetProductType; only codes 0, 1 and 9 count as a trial in
	/// CacheAuthorizationInformation.
	/// </summary>
	private const short ATH_NO_BUY_TRIAL2_TYPE = 0;
	private const short ATH_NO_BUY_TRIAL_TYPE = 1;
	private const short ATH_BETA_TYPE = 2;
	private const short ATH_BOUGHT_TYPE = 3;
	private const short ATH_COURSE_TYPE = 4;
	private const short ATH_PATCH_TYPE = 5;
	private const short ATH_DEMO_DISTRIBUTION_TYPE = 6;
	private const short ATH_NO_CHECKING_TYPE = 8;
	private const short ATH_CAN_BUY_TRIAL_TYPE = 9;
	private const short ATH_BOOK_TYPE = 10;

	/// <summary>
	/// Bit flags tested against the limitations value; a value of 6 sets both the watermark and the
	/// model-size limit.
	/// </summary>
	private const short ATH_LIMITATION_STUDENT_WATERMARK = 2;
	private const short ATH_LIMITATION_MODEL_SIZE = 4;

	/// <summary>
	/// A result passes when result % 72423 == 0. So 0 and 144846 pass, while 1 fails.
	/// </summary>
	private const int ATH_MAGIC_NUMBER = 72423;

	internal enum PalApplicationEdition
	{
		PalStandardEdition,
		PalProfessionalEdition,
		PalIndustrialEdition
	}

	internal enum PalLanguageID
	{
		/// <summary>
		/// Passed to the DLL as integers through Convert.ToInt32. Initialize replaces
		/// PalDefaultLanguage with English before any call.
		/// </summary>
		PalDefaultLanguage = 0,
		PalEnglishLanguage = 9,
		PalGermanLanguage = 7,
		PalSpanishLanguage = 10,
		PalFrenchLanguage = 12,
		PalItalianLanguage = 16,
		PalJapaneseLanguage = 17
	}

	/// <summary>
	/// Zero means nothing is loaded. FreeAthLib resets it to zero after freeing, so a second free
	/// is skipped.
	/// </summary>
	private int	m_AthLibraryHandle;

	private string	m_KeyedFile;
	private PalLanguageID	m_LanguageID;
	private PalApplicationEdition	m_Edition;
	private bool	m_TrialVersion;
	private bool	m_StudentWatermark;
	private bool	m_LimitedModelSize;

	[DllImport("kernel32", EntryPoint = "LoadLibraryA", CharSet = CharSet.Ansi, ExactSpelling=true, SetLastError=true)]
	private static extern int LoadLibrary(string lpLibFileName);

	[DllImport("kernel32", CharSet = CharSet.Ansi, ExactSpelling=true, SetLastError=true)]
	private static extern int FreeLibrary(int hLibModule);

	[DllImport("AthLib32.dll", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
	private static extern int ATH_Run4(int parentHwnd, string keyedFilePath, int callerID, short reasonForCalling, int languageID);

	[DllImport("AthLib32.dll", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
	private static extern int ATH_GetEdition(string keyPath, ref short Edition);

	[DllImport("AthLib32.dll", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
	private static extern int ATH_GetLimitations(string keyPath, ref short Limitations);

	[DllImport("AthLib32.dll", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
	private static extern int ATH_GetProductType(string keyPath, ref short productType);

	internal void Initialize(string p_KeyedFile, PalLanguageID p_LanguageID)
	{
		if (p_LanguageID == PalLanguageID.PalDefaultLanguage)
			p_LanguageID = PalLanguageID.PalEnglishLanguage;

		// Only the empty string is rejected here; a null path passes this check.
		if (p_KeyedFile == "")
			throw new Exception("KeyedFile");

		CheckLanguageArgument(p_LanguageID, "LanguageID");

		string fullPath = Utilities.GetGalvatorSystemDirectory() + "\\AthLib32.dll";
		m_AthLibraryHandle = LoadLibrary(fullPath);

		// LoadLibraryA returns 0 on failure. The key file and language are stored only after the
		// load succeeds.
		if (m_AthLibraryHandle == 0)
			throw new Exception("Could not load AthLib32.dll");

		m_KeyedFile = p_KeyedFile;
		m_LanguageID = p_LanguageID;

		CacheAuthorizationInformation();
	}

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
		catch (Exception)
		{
		}
	}

	~PalAuthorization()
	{
		FreeAthLib();
	}

	private void CacheAuthorizationInformation()
	{
		// One variable is reused for all three queries, and each query overwrites it. The edition
		// is cast by enum order: 0 Standard, 1 Professional, 2 Industrial.
		short returnValue = 0;

		CheckAthLibReturnValue(
			ATH_GetEdition(m_KeyedFile, ref returnValue));
		m_Edition = (PalApplicationEdition)returnValue;

		CheckAthLibReturnValue(
			ATH_GetProductType(m_KeyedFile, ref returnValue));

		m_TrialVersion =
			((returnValue == ATH_NO_BUY_TRIAL2_TYPE) ||
			(returnValue == ATH_NO_BUY_TRIAL_TYPE) ||
			(returnValue == ATH_CAN_BUY_TRIAL_TYPE));

		CheckAthLibReturnValue(
			ATH_GetLimitations(m_KeyedFile, ref returnValue));

		// Each flag is a separate bit test, so both can be true at once.
		m_StudentWatermark =
			((returnValue & ATH_LIMITATION_STUDENT_WATERMARK) != 0);

		m_LimitedModelSize =
			((returnValue & ATH_LIMITATION_MODEL_SIZE) != 0);
	}

	internal PalApplicationEdition Edition { get { return m_Edition; } }
	internal bool TrialVersion { get { return m_TrialVersion; } }
	internal bool StudentWatermark { get { return m_StudentWatermark; } }
	internal bool LimitedModelSize { get { return m_LimitedModelSize; } }

	internal bool AuthorizeProgramLaunch(int callerID, Int32 parentHwnd)
	{
		// The cache is refreshed even when authorization fails, and that refresh can throw if any
		// query fails.
		bool retValue =
			(ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_BOOTUP,
				Convert.ToInt32(m_LanguageID)) % ATH_MAGIC_NUMBER) == 0;

		CacheAuthorizationInformation();

		return retValue;
	}

	internal bool AuthorizeProgramUsage(int callerID, Int32 parentHwnd)
	{
		bool retValue =
			(ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_USE,
				Convert.ToInt32(m_LanguageID)) % ATH_MAGIC_NUMBER) == 0;

		CacheAuthorizationInformation();

		return retValue;
	}

	internal void ShowAuthorizationDialog(int callerID, Int32 parentHwnd)
	{
		ATH_Run4(parentHwnd, m_KeyedFile, callerID, ATH_RUN_MODE_MANUAL,
			Convert.ToInt32(m_LanguageID));

		CacheAuthorizationInformation();
	}

	internal void AuthorizeProgramShutdown(int callerID)
	{
		// Shutdown passes 0 as the window handle, ignores the result and does not refresh the
		// cache.
		ATH_Run4(0, m_KeyedFile, callerID, ATH_RUN_MODE_SHUTDOWN,
			Convert.ToInt32(m_LanguageID));
	}

	private void CheckAthLibReturnValue(int theReturnValue)
	{
		if ((theReturnValue % ATH_MAGIC_NUMBER) != 0)
			throw new Exception("Error while calling authorization-related method.");
	}

	private void CheckLanguageArgument(
		PalLanguageID whichLanguage,
		String argumentName)
	{
		// PalDefaultLanguage is listed, so the check accepts it.
		switch(whichLanguage)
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
				throw new Exception(argumentName);
		}
	}
}
}
