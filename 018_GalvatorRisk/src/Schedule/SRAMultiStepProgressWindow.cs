/*
 * Declares the progress callbacks and the window contract for long imports. The window tracks an
 * overall count and a per-step count, each with text and a percentage, plus a cancel flag the
 * worker polls.
 */
using System;
using Galvator.Risk.Main;
using System.Windows.Forms;

namespace Galvator.Risk.Schedule
{
    delegate void UpdateProgressCount(int p_Count);

    delegate void UpdateProgressText(string p_Text);

    /// <summary>
    /// InsertTasksIntoWorksheet checks this at each progress threshold and stops early when it
    /// returns true.
    /// </summary>
    delegate bool GetProgressCanceled();

    interface IMultiStepProgressWindow : IDisposable 
    {
        String WindowCaption { get; set; }
        String ProgressText { get; set; } 
        string ProgressStepText { get; set; }

        int PercentDone { get; set; } 
        int MaxCount { get; set; }
        int CurrentCount { get; set; }

        int PercentStepDone { get; set; }
        int MaxStepCount { get; set; }
        int CurrentStepCount { get; set; }

        void Refresh();
        void Close();

        void ChangeParentWindow(IntPtr p_NewParentHwnd);

        bool Canceled { get; }

        void AllowWindowingOperations(bool p_Enable);
    }
}
