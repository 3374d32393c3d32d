using System;
using System.Windows.Forms;

namespace Galvator.Risk.SRA
{
    /// <summary>
    /// Defines the interface for the dialog
    /// </summary>
    internal interface IMultiStepProgressWindow : IDisposable
    {
        /// <summary>
        /// Gets or sets the caption on the Window.
        /// </summary>
        string WindowCaption { get;set; }

        /// <summary>
        /// Sets the text displayed in the Progress Meter.
        /// </summary>
        string ProgressText { set; get; }
        
        /// <summary>
        /// The text displayed in the Progress Meter for a step.
        /// </summary>
        string ProgressStepText { set; get; }

        /// <summary>
        /// Overall percent done.
        /// </summary>
        int PercentDone
        {
            // The overall bar uses PercentDone and MaxCount/CurrentCount; the step bar uses the
            // Step-suffixed properties.
            set;
            get;
        }

        /// <summary>
        /// Maximum count to do overall.
        /// </summary>
        int MaxCount
        {
            set;
            get;
        }

        /// <summary>
        /// Current count of steps done overall
        /// </summary>
        int CurrentCount
        { 
            set; 
            get;
        }

        /// <summary>
        /// Percent done for the step
        /// </summary>
        int PercentStepDone 
        { 
        set; 
        get;
        }

        /// <summary>
        /// the Maximum count for this step
        /// </summary>
        int MaxStepCount 
        { 
            set;
            get;
        }

        /// <summary>
        /// Where within the count of steps this is
        /// </summary>
        int CurrentStepCount 
        {
            set;
            get;
        }

        /// <summary>
        /// Call this after changing text or counts so the window repaints while work runs on the
        /// same thread.
        /// </summary>
        void Refresh();

        void Close();

        // Change the parent window - ie: when Excel goes to the background for the Simulation etc
        void ChangeParentWindow(IntPtr p_NewParentHwnd);

        // Return the cancelled status of the dialog
        bool Canceled { get; }

        /// <summary>
        /// Switches ordinary window operations on or off while the progress window is shown.
        /// </summary>
        void AllowWindowingOperations(Boolean p_Enable);
    }
}
