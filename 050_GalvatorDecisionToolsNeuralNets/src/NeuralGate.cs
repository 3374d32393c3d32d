using System;
using System.Collections;
using System.Collections.Generic ;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices ;
using System.Threading ;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// NeuralGate is a static class which ensures that the user has permission to use the NeuralNets library
  /// based on the ntdk.key file.
  /// </summary>
  [ComVisible(false)] // should not be included in com interface
  public sealed class NeuralGate
  {
    static string _passedPassword;
    static string _expectedPassword;
    static PalAuthorization _authorization;
    static Hashtable _authorizedThreads;

    // Explicit static constructor to keep C# compiler from marking as beforefieldinit
    static NeuralGate()
    {
      _passedPassword = "";
      _expectedPassword = "PASSWORD_PLACEHOLDER";
      _authorizedThreads = new Hashtable();

      //NeuralGate gets used in a lot of contexts,
      //some of which don't do full initialization,
      //so we need to make sure the session name
      //is set somewhere.
      Galvator.DecisionTools.NeuralEngine.NeuralNetEngine.SessionNameSet( "PASSWORD_PLACEHOLDER" );

    }

    private NeuralGate()
    {
      // Instances are never created. Every member is static.
      throw new Exception(
        "Instances of NeuralGate class cannot be created.");
    }


    /// <summary>
    /// Used to initialize (create) new authorization and required
    /// other related objects.  Sets up authorization state so that
    /// other methods can perform checkouts of resources.
    /// Initialization is required only if the NTDK is being used.
    /// </summary>
    [MethodImpl( MethodImplOptions.Synchronized  )]
    public static void InitializeThread()
    {

      // Outside the developer's kit assembly, thread authorization is skipped entirely.
      if ( !Utilities.IamNTDKAssembly() ) // not the developer's kit
        return;
     
      
      // A matching password skips thread authorization for every thread.
      if ( CheckPassword() )
        return;

      // if this is the first call to InitializeThread for this assembly load,
      // we have to check out an authorize object

      if ( _authorization == null )
      {
        // The authorization object is created once per assembly load and is shared by all threads.
        _authorization = new PalAuthorization();

        string keyFile =
          Utilities.GetGalvatorSystemDirectory() +
          "\\ntdk.key";

        _authorization.Initialize( keyFile , PalAuthorization.PalLanguageID.PalDefaultLanguage );

      }

      // A second InitializeThread call from an already authorized thread does nothing.
      if ( _authorizedThreads.Contains( Thread.CurrentThread ) )
        return;


      // clean out any dead threads
      RemoveDeadThreads();


      // The thread hash code is the identifier passed here. AuthorizeProgramShutdown is later
      // called with the same value.
      if ( !_authorization.AuthorizeProgramLaunch(
        Thread.CurrentThread.GetHashCode() , 0 ) )
      {     
        throw new Exception(
          "NeuralTools Developer's Kit authorization failure: " +
          "no permission to run on this computer, or exceeded " +
          "allowed number of users/uses.");
      }

      // The thread is registered before the usage check. If that check then fails, FreeThread or
      // RemoveDeadThreads still shut it down.
      _authorizedThreads.Add(
            Thread.CurrentThread,
            Thread.CurrentThread );


      if ( !_authorization.AuthorizeProgramUsage(
        Thread.CurrentThread.GetHashCode() , 0 ) )
      {
        throw new Exception(
          "Permitted number of NeuralTools uses " +
          "has been exceeded.");
      }
    }

    /// <summary>
    /// This method should be called before a model building thread is closed.
    /// A COM interface module will probably be calling it repeatedly,
    /// so it may be called repeatedly.
    /// </summary>
    [MethodImpl( MethodImplOptions.Synchronized )]
    public static void FreeThread()
    {

      if ( !Utilities.IamNTDKAssembly() )
        return;

      if ( CheckPassword() )
        return;

      // Calls from threads that were never registered are ignored, so calling this repeatedly does
      // no harm.
      RemoveDeadThreads();

      if ( _authorizedThreads.Contains( Thread.CurrentThread ) )
      {
        _authorizedThreads.Remove( Thread.CurrentThread );
        _authorization.AuthorizeProgramShutdown(
          Thread.CurrentThread.GetHashCode() );
      }

      

    }

    /// <summary>
    /// checks authorization of threads that have called InitializeThread.
    /// </summary>
    internal static void CheckPermission()
    {

      // Inside the kit, each thread must have called InitializeThread unless the password matches.
      // Elsewhere, only the password is checked.
      if ( Utilities.IamNTDKAssembly() )
      {
        if ( CheckPassword () )
          return;

        // we do not want to use authorization for any of the threads that have called the
        // gate requiring method.  they need to call InitializeThread first.
        if ( !_authorizedThreads.Contains ( Thread.CurrentThread ) )
        {
          throw new Exception (
            "NeuralTools library authorization problem: IntializeThread method has not been called or it was called and failed."
            );
        }
      }
      else if ( !CheckPassword() )
      {
        throw new Exception(
          "Permission to use neural net library missing." );
      }

    }

	  internal static bool CheckPassword()
    {
      return _passedPassword.Equals( _expectedPassword );
    }

    /// <summary>
    /// Any thread that calls InitializeThread and never calls FreeThread should
    /// be cleaned up at some future point from this method.
    /// </summary>
    internal static void RemoveDeadThreads()
    {

      // Dead threads are collected first and removed afterwards, because removing entries while
      // enumerating a Hashtable throws.
      Hashtable removeThese = new Hashtable();
      Thread theThread = null;

      foreach ( DictionaryEntry thd in _authorizedThreads )
      {
        theThread = (Thread)thd.Value;
        if ( !theThread.IsAlive )
        {
          removeThese.Add( theThread, theThread );
        }
      }

      foreach ( DictionaryEntry thd in removeThese )
      {
        theThread = (Thread)thd.Value;
        _authorizedThreads.Remove( theThread );
        _authorization.AuthorizeProgramShutdown( theThread.GetHashCode() );
      }
    }


    internal static string PassedPassword
    {
      get { return _passedPassword; }
      set { _passedPassword = value ; }
    }


  }
}
