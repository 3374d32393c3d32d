/*
 * Decides whether the calling thread may use the library, with the mode chosen by
 * Utilities.IamNTDKAssembly. In one mode, InitializeThread gets a launch grant and a usage grant
 * from a PalAuthorization object for the current thread and records the thread. FreeThread
 * releases the thread, and CheckPermission throws for any thread not recorded. In the other mode,
 * CheckPermission requires GlobalItems._initializedForPCR or a matching password. A password set
 * through PassedPassword that equals the stored value skips these checks.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;
using System.Threading;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
[ComVisible(false)]
public sealed class NeuralGate
{
  //these should never get reset, or the neuralGate is left open
  static private string _passedPassword = "";
  static private string _expectedPassword = "<NEURAL_GATE_PASSWORD>";

  static private PalAuthorization _authorization;
  /// <summary>
  /// Each entry is keyed and valued by a Thread object. A thread's presence means it holds a launch
  /// grant that must be released through AuthorizeProgramShutdown.
  /// </summary>
  static private Hashtable _authorizedThreads;

  static NeuralGate()
  {
    _authorizedThreads = new Hashtable();
  }

  //cannot instantiate this class, and no derived classes of this class
  private NeuralGate()
  {
    // Throwing here means the type can only be used through its static members.
    throw new Exception("Instances of NeuralGate class cannot be created.");
  }

  /// <summary>
  /// Synchronized on a static method locks on the type, so InitializeThread and FreeThread never
  /// run at the same time.
  /// </summary>
  [MethodImpl( MethodImplOptions.Synchronized)]
  static public void InitializeThread()
  { //ntdk api only
    if (!Utilities.IamNTDKAssembly())
      return; //ntsa methods already initialized their license
    if (CheckPassword())
      return;
    // The authorization object is created once, on the first call that gets this far, and reads
    // its key file from the system directory.
    if (_authorization == null)
    {
      _authorization = new PalAuthorization();
      string licenseFileName = Utilities.GetGalvatorSystemDirectory() + "\\" + "ntdk.key" ;
      PalAuthorization.PalLanguageID languageID = PalAuthorization.PalLanguageID.PalDefaultLanguage;
      _authorization.Initialize(licenseFileName, languageID);
    }
    if (_authorizedThreads.Contains(Thread.CurrentThread))
      return; //already initialized this thread
    // Releases the grants held by ended threads before asking for a new one.
    RemoveDeadThreads();
    if (!_authorization.AuthorizeProgramLaunch(Thread.CurrentThread.GetHashCode(), 0))
      throw new Exception("NeuralTools Developer's Kit authorization failure: no " +
                          "permission to run on this computer, or exceeded allowed " +
                          "number of users/uses.");
    // The thread is recorded before the usage check, so if that check throws, FreeThread or
    // RemoveDeadThreads still releases its launch grant.
    _authorizedThreads.Add(Thread.CurrentThread, Thread.CurrentThread);
    if (!_authorization.AuthorizeProgramUsage(Thread.CurrentThread.GetHashCode(), 0))
      throw new Exception("Permitted number of NeuralTools uses has been exceeded.");
  }

  [MethodImpl( MethodImplOptions.Synchronized)]
  static public void FreeThread()
  { //ntdk api only
    if (!Utilities.IamNTDKAssembly())
      return; //ntsa methods already initialized their license
    if (CheckPassword())
      return;
    RemoveDeadThreads();
    if (_authorizedThreads.Contains(Thread.CurrentThread))
    {
      _authorizedThreads.Remove(Thread.CurrentThread);
      _authorization.AuthorizeProgramShutdown(Thread.CurrentThread.GetHashCode());
    }
  }

  static internal void CheckPermission()
  {
    if (Utilities.IamNTDKAssembly())
    {
      if (CheckPassword())
        return;
      if (!_authorizedThreads.Contains(Thread.CurrentThread))
        throw new Exception("NeuralTools library authorization problem: IntializeThread "+
                            "method has not been called or it was called and failed.");
    }
    else
    { //ntsa case
      if (GlobalItems._initializedForPCR)
        return;
      if (!CheckPassword())
        throw new Exception("Permission to use neural net library missing.");
      //otherwise fall-through
    }
  }

  static internal bool CheckPassword()
  {
    return _passedPassword.Equals(_expectedPassword);
  }

  static internal void RemoveDeadThreads()
  {
    Hashtable deadThreads = new Hashtable();
    Thread deadThread = null;
    // Dead threads are gathered first, because removing entries from a Hashtable while enumerating
    // it throws InvalidOperationException.
    foreach(DictionaryEntry de in _authorizedThreads)
    {
      deadThread = (Thread)de.Value;
      if (!deadThread.IsAlive)
        deadThreads.Add(deadThread, deadThread);
    }
    foreach(DictionaryEntry de in deadThreads)
    {
      deadThread = (Thread)de.Value;
      _authorizedThreads.Remove(deadThread);
      _authorization.AuthorizeProgramShutdown(deadThread.GetHashCode());
    }
  }

  /// <summary>
  /// The setter is the only thing that changes the password, and CheckPassword compares it with the
  /// stored value using ordinal string equality.
  /// </summary>
  static internal string PassedPassword
  {
    set
    {
      _passedPassword = value;
    }
    get
    {
      return _passedPassword;
    }
  }

} // end of class NeuralGate
} // end of namespace
