/*
 * Lets the user pick the option quad's rollover rule and two display flags, and writes each choice
 * straight into shared AppCommon settings. Each handler follows the same path: update the
 * AppCommon value, then call AppCommon.OSM.SetRolloverSettings, and for rollover changes also tell
 * the option quad form to refresh if it is visible. The mblnLoading flag is shared by every
 * handler and stops them from acting while it is true. Keystrokes go first to the shared
 * AppCommon.ProcessKeystroke handler.
 */
using System;
using System.Windows.Forms;
using IBApp;
using IBDataFeed;
using IBFeed;
using IBFeed.IBAPI;
using MyGeneral.MWSIndicators;
using Microsoft.Win32;

namespace IB_Data_Feed
{
	public partial class frmOptionSettings : Form, IAppEventsInterface
	{

		public frmOptionSettings()
		{
			FormClosing += new FormClosingEventHandler(frm_FormClosing);
			KeyPress += new KeyPressEventHandler(frm_KeyPress);
			KeyUp += new KeyEventHandler(frm_KeyUp);
			// Creating the controls here runs the designer property setters, which attach each
			// control's CheckedChanged or Click handler.
			InitializeComponent();
		}

		private const string RegPath = "HKEY_CURRENT_USER\\Software\\ZalroRa\\IB\\OptionSettings\\";

		private void frm_KeyUp(object sender, KeyEventArgs e)
		{
			Form frm = this;
			// The checked cast throws OverflowException if KeyValue falls outside the short range;
			// a true result marks the key as consumed.
			e.Handled = AppCommon.ProcessKeystroke(checked((short)e.KeyValue), e.Shift, e.Control, e.Alt, ref frm);
			if (!e.Handled)
			{
				// Only keys the shared handler left unhandled reach this check, so the form
				// position is reset only in that case.
				if (AppCommon.LastKeyALTZ)
				{
					ResetFormPosition();
				}
			}
		}

		/// <summary>
		/// While true, the handlers below skip their updates, except that chkBidAskLast still
		/// stores its value.
		/// </summary>
		private bool mblnLoading;

		private void rbRollNever_CheckedChanged(object sender, EventArgs e)
		{
			// Selecting a radio button also raises CheckedChanged on the one being cleared, so the
			// Checked test lets only the newly selected button act.
			if ((rbRollNever.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.roNever;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRollSameDay_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRollSameDay.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.roSameDay;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRollOneDay_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRollOneDay.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.roOneday;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRollOneWeek_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRollOneWeek.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro1Week;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRoll2Week_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRoll2Weeks.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro2Weeks;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRoll4Weeks_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRoll4Weeks.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro4Weeks;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRoll8Weeks_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRoll8Weeks.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro8Weeks;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRoll12Weeks_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRoll12Weeks.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro12Weeks;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		private void rbRoll16Weeks_CheckedChanged(object sender, EventArgs e)
		{
			if ((rbRoll16Weeks.Checked & !mblnLoading))
			{
				AppCommon.OptionQuadRollover = AppCommon.RolloverTypes.ro16Weeks;
				AppCommon.OSM.SetRolloverSettings();
				if (AppCommon.OptionQuadVisible)
					My.MyProject.Forms.frmOptionQuad.RolloverChanged();
			}
		}

		/// <summary>
		/// Click is raised only by user action, and by then the box has already toggled, so Checked
		/// holds the new value.
		/// </summary>
		private void chkNoFlash_Click(object sender, EventArgs e)
		{
			if (!mblnLoading)
			{
				AppCommon.OptionQuadFlash = chkNoFlash.Checked;
				AppCommon.OSM.SetRolloverSettings();
			}
		}

		private void chkBidAskLast_CheckedChanged(object sender, EventArgs e)
		{
			// Stored before the loading check, so AppCommon tracks this box even when its state is
			// set during loading.
			AppCommon.OptionBidAskMarkers = chkBidAskLast.Checked;
			if (!mblnLoading)
			{
				// The marker change is announced before the settings are saved.
				AppCommon.OSM.ShowBAMarkersChanged();
				AppCommon.OSM.SetRolloverSettings();               
			}
		}

		public void AppFormEvent(FormEventTypes eType)
		{
		    // Every other event type is ignored.
		    if (eType == FormEventTypes.DarkModeChanged) { FixDarkMode(); }
        }

	}

}
