using System;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Exceptions thrown when synchronizing a time series with associated transform goes wrong.
    /// </summary>
	public class ErrorTransform : Exception
	{
        /// <summary>Describes the nature of the occured error.</summary>
        public enum ErrorType
        {
            /// <summary>Data fed to TimeSeries.ImportSync has negative values.</summary>
            NegativeValue,

            /// <summary>Data fed to TimeSeries.ImportSync is too short.</summary>
            TooShortData,

            /// <summary>Starting values for the transform are inconsistent with the data to be transformed.</summary>
            StartValues
        };

        /// <summary>Describes the nature of the occurred error.</summary>
        public ErrorType Type { get; private set; }

        /// <summary>Creates a new exception for synchronization errors</summary>
        /// <param name="type">Type of error that occurred</param>
		public ErrorTransform(ErrorType type) : base()
		{
			// The base constructor leaves the message at the default text, so the error kind is
			// carried only by Type.
			Type = type;
        }
    }
}
