#region "Using directives"

using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Galvator.Risk.Main;
using Galvator.DT.CoreUI;

#endregion

namespace Galvator.Risk.SRA.Forms
{
	public class SRABaseDialog : GalvatorDialog
	{
		#region "Construction/destruction routines"

		/// <summary>
		/// Parameterless form, used without a risk context; Context stays unassigned here.
		/// </summary>
		public SRABaseDialog() : base()
		{
			this.InitializeControls();
		}
		/// <summary>
		/// Stores the context here as well as passing it to the base, so Context is set before
		/// derived constructors use it.
		/// </summary>
		public SRABaseDialog(RiskContext p_Context) : base(p_Context)
		{
			this.Context = p_Context;
			this.InitializeControls();
		}

		/// <summary>
		/// Shared by both constructors so designer setup runs once whichever one is used.
		/// </summary>
		private void InitializeControls()
		{
			InitializeComponent();

		}

		/// <summary>
		/// The risk context of the dialog (the base class holds it as its product context).
		/// </summary>
		public new RiskContext Context { get; private set; }

		/// <summary>
		/// True until the dialog has been shown for the first time, while its controls are being filled.
		/// </summary>
		protected bool IsInitializing { get; private set; } = true;

		protected override void OnShown(System.EventArgs e)
		{
			IsInitializing = false;
			base.OnShown(e);
		}

		#endregion

		#region "Component Designer generated code"

		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;			
			this.Text = "SRABaseDialog";
		}

		#endregion
	}
}
