/*
 * Defines the library's exception family. Every one derives from PalNeuralException, whose
 * message-taking constructors log the new exception through GlobalItems.Logger. Subclasses fix or
 * build the message for one kind of failure: library not initialized, an error from an external
 * DLL, missing components, an unlicensed session, or a null argument.
 */
using System;
using Galvator.DecisionTools.NeuralNets; // the logger (NeuralLogger) lives in this library

namespace Galvator.DecisionTools.NeuralNets 
{
	public class PalNeuralException : Exception
	{
		/// <summary>
		/// The parameterless constructor does not log; only the constructors that take a message
		/// do.
		/// </summary>
		internal PalNeuralException() : base() {}
		
		internal PalNeuralException(string message) : base(message) 
		{
			GlobalItems.Logger.LogNewException(this);			
		}
		
		internal PalNeuralException(string message, Exception innerEx) : base(message, innerEx)
		{
			GlobalItems.Logger.LogNewException(this);			
		} 
	}
	
	public class PalNeuralExceptionOther : PalNeuralException
	{
		private PalNeuralExceptionOther() : base() {}

		internal PalNeuralExceptionOther(string message) : base(message) {}
	}

    public class PalNeuralExceptionLibraryIsNotInitialized : PalNeuralException
    {               
        /// <summary>
        /// This is the only constructor with public access, so callers outside the library can
        /// create this exception.
        /// </summary>
        public PalNeuralExceptionLibraryIsNotInitialized() : base( "@RISK Library is not initialized.") { }
    }
    
	public class PalNeuralExceptionInRskLibDLL : PalNeuralException
	{
		private PalNeuralExceptionInRskLibDLL() : base() {}

		/// <summary>
		/// The inner exception's message is repeated in the outer message, and the inner exception
		/// is kept as InnerException.
		/// </summary>
		internal PalNeuralExceptionInRskLibDLL(Exception innerEx) : base("Exception raised in RskLib DLL component: "+innerEx.Message, innerEx) {}
	}

	public class PalNeuralExceptionPCRNotInstalled : PalNeuralException
	{
		private PalNeuralExceptionPCRNotInstalled() : base() {}

		internal PalNeuralExceptionPCRNotInstalled(string message) : base(message) {}
	}

    public class PalNeuralExceptionFailureToLoadComponent : PalNeuralException
    {
        private PalNeuralExceptionFailureToLoadComponent() : base() { }

        internal PalNeuralExceptionFailureToLoadComponent(string message) : base(message) { }
    }

	public class PalNeuralExceptionUserSessionIsNotLicensed : PalNeuralException
	{
		private PalNeuralExceptionUserSessionIsNotLicensed() : base() {}

		/// <summary>
		/// The session ID is placed into the message text.
		/// </summary>
		internal PalNeuralExceptionUserSessionIsNotLicensed(string userSessionID) : 
			base("The current user session (ID=" + userSessionID + 
			") is not licensed: a license has not been checked out successfully, or it was checked out, but has already been checked in."){}
	}
	
	public class PalNeuralExceptionNullArgument : PalNeuralException
	{
		private PalNeuralExceptionNullArgument() : base() {}

		internal PalNeuralExceptionNullArgument(string parameterName) : base(parameterName + " is null.") {}
	}
}
