using IBDataFeed;
namespace IB_Data_Feed
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class frmOptionSettings : global::System.Windows.Forms.Form
    {

        //Form overrides dispose to clean up the component list.
        [global::System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [global::System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new global::System.ComponentModel.Container();
            var resources = new global::System.ComponentModel.ComponentResourceManager(typeof(frmOptionSettings));
            rbRollOneDay = new global::System.Windows.Forms.RadioButton();
            gbRollover = new global::System.Windows.Forms.GroupBox();
            rbRoll16Weeks = new global::System.Windows.Forms.RadioButton();
            rbRoll12Weeks = new global::System.Windows.Forms.RadioButton();
            rbRoll8Weeks = new global::System.Windows.Forms.RadioButton();
            rbRollOneWeek = new global::System.Windows.Forms.RadioButton();
            rbRoll2Weeks = new global::System.Windows.Forms.RadioButton();
            rbRoll4Weeks = new global::System.Windows.Forms.RadioButton();
            rbRollNever = new global::System.Windows.Forms.RadioButton();
            rbRollSameDay = new global::System.Windows.Forms.RadioButton();
            TT = new global::System.Windows.Forms.ToolTip(components);
            chkNoFlash = new global::System.Windows.Forms.CheckBox();
            chkBidAskLast = new global::System.Windows.Forms.CheckBox();
            lblMarkerDetails = new global::System.Windows.Forms.Label();
            gbRollover.SuspendLayout();
            SuspendLayout();
            //
            //rbRollOneDay
            //
            rbRollOneDay.AutoSize = true;
            rbRollOneDay.Location = new global::System.Drawing.Point(6, 65);
            rbRollOneDay.Name = "rbRollOneDay";
            rbRollOneDay.Size = new global::System.Drawing.Size(53, 17);
            rbRollOneDay.TabIndex = 2;
            rbRollOneDay.TabStop = true;
            rbRollOneDay.Text = "1 Day";
            TT.SetToolTip(rbRollOneDay, "When the expiry is next day, the system will look to next nearest expirations");
            rbRollOneDay.UseVisualStyleBackColor = true;
            //
            //gbRollover
            //
            gbRollover.BackColor = global::System.Drawing.Color.Transparent;
            gbRollover.Controls.Add(rbRoll16Weeks);
            gbRollover.Controls.Add(rbRoll12Weeks);
            gbRollover.Controls.Add(rbRoll8Weeks);
            gbRollover.Controls.Add(rbRollOneWeek);
            gbRollover.Controls.Add(rbRoll2Weeks);
            gbRollover.Controls.Add(rbRoll4Weeks);
            gbRollover.Controls.Add(rbRollNever);
            gbRollover.Controls.Add(rbRollSameDay);
            gbRollover.Controls.Add(rbRollOneDay);
            gbRollover.Location = new global::System.Drawing.Point(1, 1);
            gbRollover.Name = "gbRollover";
            gbRollover.Size = new global::System.Drawing.Size(94, 221);
            gbRollover.TabIndex = 1;
            gbRollover.TabStop = false;
            gbRollover.Text = "Roll over day";
            TT.SetToolTip(gbRollover, "Select the Roll-Over dates");
            //
            //rbRoll16Weeks
            //
            rbRoll16Weeks.AutoSize = true;
            rbRoll16Weeks.Location = new global::System.Drawing.Point(6, 200);
            rbRoll16Weeks.Name = "rbRoll16Weeks";
            rbRoll16Weeks.Size = new global::System.Drawing.Size(74, 17);
            rbRoll16Weeks.TabIndex = 8;
            rbRoll16Weeks.TabStop = true;
            rbRoll16Weeks.Text = "16 Weeks";
            TT.SetToolTip(rbRoll16Weeks, "When the expiry is under 16 weeks, this will look to next nearest expirations.\r\n");
            rbRoll16Weeks.UseVisualStyleBackColor = true;
            //
            //rbRoll12Weeks
            //
            rbRoll12Weeks.AutoSize = true;
            rbRoll12Weeks.Location = new global::System.Drawing.Point(6, 179);
            rbRoll12Weeks.Name = "rbRoll12Weeks";
            rbRoll12Weeks.Size = new global::System.Drawing.Size(74, 17);
            rbRoll12Weeks.TabIndex = 7;
            rbRoll12Weeks.TabStop = true;
            rbRoll12Weeks.Text = "12 Weeks";
            TT.SetToolTip(rbRoll12Weeks, "When the expiry is under 12 weeks, this will look to next nearest expirations.\r\n");
            rbRoll12Weeks.UseVisualStyleBackColor = true;
            //
            //rbRoll8Weeks
            //
            rbRoll8Weeks.AutoSize = true;
            rbRoll8Weeks.Location = new global::System.Drawing.Point(6, 157);
            rbRoll8Weeks.Name = "rbRoll8Weeks";
            rbRoll8Weeks.Size = new global::System.Drawing.Size(68, 17);
            rbRoll8Weeks.TabIndex = 6;
            rbRoll8Weeks.TabStop = true;
            rbRoll8Weeks.Text = "8 Weeks";
            TT.SetToolTip(rbRoll8Weeks, "When the expiry is under 8 weeks, this will look to next nearest expirations.\r\n");
            rbRoll8Weeks.UseVisualStyleBackColor = true;
            //
            //rbRollOneWeek
            //
            rbRollOneWeek.AutoSize = true;
            rbRollOneWeek.Location = new global::System.Drawing.Point(6, 88);
            rbRollOneWeek.Name = "rbRollOneWeek";
            rbRollOneWeek.Size = new global::System.Drawing.Size(63, 17);
            rbRollOneWeek.TabIndex = 3;
            rbRollOneWeek.TabStop = true;
            rbRollOneWeek.Text = "1 Week";
            TT.SetToolTip(rbRollOneWeek, "When the expiry is under 1 week, this will look to next nearest expirations.");
            rbRollOneWeek.UseVisualStyleBackColor = true;
            //
            //rbRoll2Weeks
            //
            rbRoll2Weeks.AutoSize = true;
            rbRoll2Weeks.Location = new global::System.Drawing.Point(6, 111);
            rbRoll2Weeks.Name = "rbRoll2Weeks";
            rbRoll2Weeks.Size = new global::System.Drawing.Size(68, 17);
            rbRoll2Weeks.TabIndex = 4;
            rbRoll2Weeks.TabStop = true;
            rbRoll2Weeks.Text = "2 Weeks";
            TT.SetToolTip(rbRoll2Weeks, "When the expiry is under 2 weeks, this will look to next nearest expirations.");
            rbRoll2Weeks.UseVisualStyleBackColor = true;
            //
            //rbRoll4Weeks
            //
            rbRoll4Weeks.AutoSize = true;
            rbRoll4Weeks.Location = new global::System.Drawing.Point(6, 134);
            rbRoll4Weeks.Name = "rbRoll4Weeks";
            rbRoll4Weeks.Size = new global::System.Drawing.Size(68, 17);
            rbRoll4Weeks.TabIndex = 5;
            rbRoll4Weeks.TabStop = true;
            rbRoll4Weeks.Text = "4 Weeks";
            TT.SetToolTip(rbRoll4Weeks, "When the expiry is under 4 weeks, this will look to next nearest expirations.\r\n");
            rbRoll4Weeks.UseVisualStyleBackColor = true;
            //
            //rbRollNever
            //
            rbRollNever.AutoSize = true;
            rbRollNever.Location = new global::System.Drawing.Point(6, 19);
            rbRollNever.Name = "rbRollNever";
            rbRollNever.Size = new global::System.Drawing.Size(54, 17);
            rbRollNever.TabIndex = 0;
            rbRollNever.TabStop = true;
            rbRollNever.Text = "Never";
            TT.SetToolTip(rbRollNever, "System will use the nearest expiry date even when it is today");
            rbRollNever.UseVisualStyleBackColor = true;
            //
            //rbRollSameDay
            //
            rbRollSameDay.AutoSize = true;
            rbRollSameDay.Location = new global::System.Drawing.Point(6, 42);
            rbRollSameDay.Name = "rbRollSameDay";
            rbRollSameDay.Size = new global::System.Drawing.Size(74, 17);
            rbRollSameDay.TabIndex = 1;
            rbRollSameDay.TabStop = true;
            rbRollSameDay.Text = "Same Day";
            TT.SetToolTip(rbRollSameDay, "If options expire today, the system will use Options from the next nearest expiry.");
            rbRollSameDay.UseVisualStyleBackColor = true;
            //
            //chkNoFlash
            //
            chkNoFlash.AutoSize = true;
            chkNoFlash.BackColor = global::System.Drawing.Color.Transparent;
            chkNoFlash.Location = new global::System.Drawing.Point(7, 235);
            chkNoFlash.Name = "chkNoFlash";
            chkNoFlash.Size = new global::System.Drawing.Size(80, 17);
            chkNoFlash.TabIndex = 9;
            chkNoFlash.Text = "Flash Quad";
            TT.SetToolTip(chkNoFlash, "The Quad will flash colors when the Option codes change due to a price barrier change.");
            chkNoFlash.UseVisualStyleBackColor = false;
            //
            //chkBidAskLast
            //
            chkBidAskLast.AutoSize = true;
            chkBidAskLast.BackColor = global::System.Drawing.Color.Transparent;
            chkBidAskLast.Location = new global::System.Drawing.Point(7, 258);
            chkBidAskLast.Name = "chkBidAskLast";
            chkBidAskLast.Size = new global::System.Drawing.Size(64, 17);
            chkBidAskLast.TabIndex = 11;
            chkBidAskLast.Text = "Markers";
            TT.SetToolTip(chkBidAskLast, "Bid/Ask versus Last sale markers.");
            chkBidAskLast.UseMnemonic = false;
            chkBidAskLast.UseVisualStyleBackColor = false;
            //
            //lblMarkerDetails
            //
            lblMarkerDetails.BackColor = global::System.Drawing.Color.Transparent;
            lblMarkerDetails.Location = new global::System.Drawing.Point(26, 276);
            lblMarkerDetails.Name = "lblMarkerDetails";
            lblMarkerDetails.Size = new global::System.Drawing.Size(63, 50);
            lblMarkerDetails.TabIndex = 10;
            lblMarkerDetails.Text = "for Bid/Ask versus Last sale";
            TT.SetToolTip(lblMarkerDetails, "Bid/Ask versus recent Last sale markers.");
            lblMarkerDetails.UseMnemonic = false;
            //
            //frmOptionSettings
            //
            AutoScaleDimensions = new global::System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new global::System.Drawing.Size(93, 329);
            Controls.Add(lblMarkerDetails);
            Controls.Add(chkBidAskLast);
            Controls.Add(chkNoFlash);
            Controls.Add(gbRollover);
            FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            Icon = (global::System.Drawing.Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Name = "frmOptionSettings";
            StartPosition = global::System.Windows.Forms.FormStartPosition.Manual;
            Text = "Option Rollover";
            gbRollover.ResumeLayout(false);
            gbRollover.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        internal virtual global::System.Windows.Forms.RadioButton rbRollOneDay
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRollOneDay;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRollOneDay_CheckedChanged = new global::System.EventHandler(rbRollOneDay_CheckedChanged);
                if (_rbRollOneDay != null)
                {
                    _rbRollOneDay.CheckedChanged -= value_rbRollOneDay_CheckedChanged;
                }
                _rbRollOneDay = value;
                if (_rbRollOneDay != null)
                {
                    _rbRollOneDay.CheckedChanged += value_rbRollOneDay_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRollOneDay;

        internal virtual global::System.Windows.Forms.GroupBox gbRollover
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _gbRollover;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _gbRollover = value;
            }
        }

        private global::System.Windows.Forms.GroupBox _gbRollover;

        internal virtual global::System.Windows.Forms.RadioButton rbRollNever
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRollNever;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRollNever_CheckedChanged = new global::System.EventHandler(rbRollNever_CheckedChanged);
                if (_rbRollNever != null)
                {
                    _rbRollNever.CheckedChanged -= value_rbRollNever_CheckedChanged;
                }
                _rbRollNever = value;
                if (_rbRollNever != null)
                {
                    _rbRollNever.CheckedChanged += value_rbRollNever_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRollNever;

        internal virtual global::System.Windows.Forms.RadioButton rbRollSameDay
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRollSameDay;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRollSameDay_CheckedChanged = new global::System.EventHandler(rbRollSameDay_CheckedChanged);
                if (_rbRollSameDay != null)
                {
                    _rbRollSameDay.CheckedChanged -= value_rbRollSameDay_CheckedChanged;
                }
                _rbRollSameDay = value;
                if (_rbRollSameDay != null)
                {
                    _rbRollSameDay.CheckedChanged += value_rbRollSameDay_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRollSameDay;

        internal virtual global::System.Windows.Forms.ToolTip TT
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _TT;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _TT = value;
            }
        }

        private global::System.Windows.Forms.ToolTip _TT;

        internal virtual global::System.Windows.Forms.CheckBox chkNoFlash
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _chkNoFlash;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_chkNoFlash_Click = new global::System.EventHandler(chkNoFlash_Click);
                if (_chkNoFlash != null)
                {
                    _chkNoFlash.Click -= value_chkNoFlash_Click;
                }
                _chkNoFlash = value;
                if (_chkNoFlash != null)
                {
                    _chkNoFlash.Click += value_chkNoFlash_Click;
                }
            }
        }

        private global::System.Windows.Forms.CheckBox _chkNoFlash;

        internal virtual global::System.Windows.Forms.CheckBox chkBidAskLast
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _chkBidAskLast;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_chkBidAskLast_CheckedChanged = new global::System.EventHandler(chkBidAskLast_CheckedChanged);
                if (_chkBidAskLast != null)
                {
                    _chkBidAskLast.CheckedChanged -= value_chkBidAskLast_CheckedChanged;
                }
                _chkBidAskLast = value;
                if (_chkBidAskLast != null)
                {
                    _chkBidAskLast.CheckedChanged += value_chkBidAskLast_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.CheckBox _chkBidAskLast;

        internal virtual global::System.Windows.Forms.Label lblMarkerDetails
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _lblMarkerDetails;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _lblMarkerDetails = value;
            }
        }

        private global::System.Windows.Forms.Label _lblMarkerDetails;

        internal virtual global::System.Windows.Forms.RadioButton rbRollOneWeek
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRollOneWeek;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRollOneWeek_CheckedChanged = new global::System.EventHandler(rbRollOneWeek_CheckedChanged);
                if (_rbRollOneWeek != null)
                {
                    _rbRollOneWeek.CheckedChanged -= value_rbRollOneWeek_CheckedChanged;
                }
                _rbRollOneWeek = value;
                if (_rbRollOneWeek != null)
                {
                    _rbRollOneWeek.CheckedChanged += value_rbRollOneWeek_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRollOneWeek;

        internal virtual global::System.Windows.Forms.RadioButton rbRoll2Weeks
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRoll2Weeks;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRoll2Weeks_CheckedChanged = new global::System.EventHandler(rbRoll2Week_CheckedChanged);
                if (_rbRoll2Weeks != null)
                {
                    _rbRoll2Weeks.CheckedChanged -= value_rbRoll2Weeks_CheckedChanged;
                }
                _rbRoll2Weeks = value;
                if (_rbRoll2Weeks != null)
                {
                    _rbRoll2Weeks.CheckedChanged += value_rbRoll2Weeks_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRoll2Weeks;

        internal virtual global::System.Windows.Forms.RadioButton rbRoll4Weeks
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRoll4Weeks;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRoll4Weeks_CheckedChanged = new global::System.EventHandler(rbRoll4Weeks_CheckedChanged);
                if (_rbRoll4Weeks != null)
                {
                    _rbRoll4Weeks.CheckedChanged -= value_rbRoll4Weeks_CheckedChanged;
                }
                _rbRoll4Weeks = value;
                if (_rbRoll4Weeks != null)
                {
                    _rbRoll4Weeks.CheckedChanged += value_rbRoll4Weeks_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRoll4Weeks;

        internal virtual global::System.Windows.Forms.RadioButton rbRoll12Weeks
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRoll12Weeks;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRoll12Weeks_CheckedChanged = new global::System.EventHandler(rbRoll12Weeks_CheckedChanged);
                if (_rbRoll12Weeks != null)
                {
                    _rbRoll12Weeks.CheckedChanged -= value_rbRoll12Weeks_CheckedChanged;
                }
                _rbRoll12Weeks = value;
                if (_rbRoll12Weeks != null)
                {
                    _rbRoll12Weeks.CheckedChanged += value_rbRoll12Weeks_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRoll12Weeks;

        internal virtual global::System.Windows.Forms.RadioButton rbRoll8Weeks
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRoll8Weeks;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRoll8Weeks_CheckedChanged = new global::System.EventHandler(rbRoll8Weeks_CheckedChanged);
                if (_rbRoll8Weeks != null)
                {
                    _rbRoll8Weeks.CheckedChanged -= value_rbRoll8Weeks_CheckedChanged;
                }
                _rbRoll8Weeks = value;
                if (_rbRoll8Weeks != null)
                {
                    _rbRoll8Weeks.CheckedChanged += value_rbRoll8Weeks_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRoll8Weeks;

        internal virtual global::System.Windows.Forms.RadioButton rbRoll16Weeks
        {
            [global::System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _rbRoll16Weeks;
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                global::System.EventHandler value_rbRoll16Weeks_CheckedChanged = new global::System.EventHandler(rbRoll16Weeks_CheckedChanged);
                if (_rbRoll16Weeks != null)
                {
                    _rbRoll16Weeks.CheckedChanged -= value_rbRoll16Weeks_CheckedChanged;
                }
                _rbRoll16Weeks = value;
                if (_rbRoll16Weeks != null)
                {
                    _rbRoll16Weeks.CheckedChanged += value_rbRoll16Weeks_CheckedChanged;
                }
            }
        }

        private global::System.Windows.Forms.RadioButton _rbRoll16Weeks;
    }
}
