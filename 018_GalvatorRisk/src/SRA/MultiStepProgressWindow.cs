/*
 * A fixed-layout progress window with two label and bar pairs, one for overall progress and one
 * for the current step. Each bar takes either a percentage directly or a count against a maximum,
 * which is converted to a rounded percentage. Bar updates are marshalled to the window's thread
 * and followed by an immediate repaint. Cancel only sets a flag, which the running work has to
 * poll.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;

namespace Galvator.Risk.SRA
{
	/// <summary>
	/// Progress window with two levels: the overall progress of an import, and the progress within its current step.
	/// A cancelable window shows a Cancel button, which sets Canceled for the running work to poll.
	/// </summary>
	internal class MultiStepProgressWindow : GalvatorForm, IMultiStepProgressWindow
	{
		private readonly LabelControl m_LabelProgress = new LabelControl { Location = new Point(12, 12), AutoSizeMode = LabelAutoSizeMode.None, Size = new Size(360, 18) };
		private readonly ProgressBarControl m_ProgressMain = new ProgressBarControl { Location = new Point(12, 34), Size = new Size(360, 18) };
		private readonly LabelControl m_LabelStep = new LabelControl { Location = new Point(12, 62), AutoSizeMode = LabelAutoSizeMode.None, Size = new Size(360, 18) };
		private readonly ProgressBarControl m_ProgressStep = new ProgressBarControl { Location = new Point(12, 84), Size = new Size(360, 18) };
		private readonly SimpleButton m_ButtonCancel = new SimpleButton { Location = new Point(297, 112), Size = new Size(75, 23) };
		/// <summary>
		/// Both maximums start at 100, so counts set before any maximum read as percentages.
		/// </summary>
		private int m_MaxCount = 100, m_CurrentCount, m_MaxStepCount = 100, m_CurrentStepCount;

		public MultiStepProgressWindow(WinFormsProductContext p_Context, bool p_Cancelable) : base(p_Context)
		{
			FormBorderStyle = FormBorderStyle.FixedDialog;
			ControlBox = false;
			ShowInTaskbar = false;
			// The extra 33 pixels of height give room for the Cancel button.
			ClientSize = new Size(384, p_Cancelable ? 147 : 114);
			Text = "";
			m_ButtonCancel.Visible = p_Cancelable;
			m_ButtonCancel.Text = p_Context.CommonString(CommonString.Cancel);
			// The button is disabled after one click, and Canceled stays true for the rest of the
			// window's life.
			m_ButtonCancel.Click += (s, e) => { Canceled = true; m_ButtonCancel.Enabled = false; };
			Controls.AddRange(new Control[] { m_LabelProgress, m_ProgressMain, m_LabelStep, m_ProgressStep, m_ButtonCancel });
		}

		public string WindowCaption { get => Text; set => Text = value; }

		/// <summary>
		/// Refresh repaints at once, so the new text shows even while the caller keeps the thread
		/// busy.
		/// </summary>
		public string ProgressText { get => m_LabelProgress.Text; set { m_LabelProgress.Text = value; Refresh(); } }

		public string ProgressStepText { get => m_LabelStep.Text; set { m_LabelStep.Text = value; Refresh(); } }

		/// <summary>Clamped to 0..100; MaxCount goes back to 100 so that a later CurrentCount is a percentage again.</summary>
		public int PercentDone
		{
			get => m_ProgressMain.Position;
			set { m_CurrentCount = Math.Max(0, Math.Min(100, value)); m_MaxCount = 100; SetPosition(m_ProgressMain, m_CurrentCount); }
		}

		/// <summary>
		/// Kept at 1 or more so that CurrentCount never divides by zero.
		/// </summary>
		public int MaxCount { get => m_MaxCount; set => m_MaxCount = Math.Max(1, value); }

		public int CurrentCount
		{
			get => m_CurrentCount;
			// With MaxCount 8 and CurrentCount 3, 37.5 rounds to 38; changing MaxCount later does
			// not move the bar until CurrentCount is set again.
			set { m_CurrentCount = value; SetPosition(m_ProgressMain, (int)Math.Round(100.0 * value / m_MaxCount)); }
		}

		public int PercentStepDone
		{
			get => m_ProgressStep.Position;
			set { m_CurrentStepCount = Math.Max(0, Math.Min(100, value)); m_MaxStepCount = 100; SetPosition(m_ProgressStep, m_CurrentStepCount); }
		}

		public int MaxStepCount { get => m_MaxStepCount; set => m_MaxStepCount = Math.Max(1, value); }

		public int CurrentStepCount
		{
			get => m_CurrentStepCount;
			// Same conversion as CurrentCount: MaxStepCount 4 and CurrentStepCount 1 gives 25.
			set { m_CurrentStepCount = value; SetPosition(m_ProgressStep, (int)Math.Round(100.0 * value / m_MaxStepCount)); }
		}

		public bool Canceled { get; private set; }

		public void ChangeParentWindow(IntPtr p_NewParentHwnd) => WindowAPI.ChangeParent(Handle, p_NewParentHwnd);

		public void AllowWindowingOperations(bool p_Enable) => WindowAPI.Enable(Handle, p_Enable);

		private void SetPosition(ProgressBarControl p_Bar, int p_Position)
		{
			if (p_Bar.InvokeRequired)
			{
				// Invoke runs the update on the window's thread and blocks the caller until it
				// finishes.
				p_Bar.Invoke(new MethodInvoker(() => SetPosition(p_Bar, p_Position)));
				return;
			}
			// Skipping an unchanged position avoids a repaint for every count that rounds to the
			// same percentage.
			if (p_Bar.Position == p_Position) return;
			p_Bar.Position = p_Position;
			Refresh();
		}
	}
}
