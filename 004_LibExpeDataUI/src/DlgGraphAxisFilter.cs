/*
 * Modal dialog that lets the user fix both Y axis ranges and the shared time window of a chart.
 * The constructor prefills the text boxes from an existing GraphFixedAxis. The OK handler parses
 * and checks every field and copies the results into the public properties. Any failure shows a
 * message box and resets DialogResult to None, which keeps the dialog open. Cancel and Clear close
 * it with the Cancel and Abort results their buttons carry, so the caller can tell the three
 * outcomes apart.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace LibExpeDataUI
{
    internal class DlgGraphAxisFilter : Form
    {
        /// <summary>
        /// Written by the OK handler only; callers read them after the dialog returns OK.
        /// </summary>
        public double MinPrimaryY { get; set; }
        public double MaxPrimaryY { get; set; }
        public double MinSecondaryY { get; set; }
        public double MaxSecondaryY { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }

        /// <summary>
        /// The start date of the recording, so that the user doesn't enter start dates before that. Helper to determine the minimum and maximum limits.
        /// </summary>
        public DateTime RecordingStartDate { get; set; }

        private Label lblPrimaryYMax;
        private Label lblPrimaryYMin;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private Label label1;
        private Label label2;
        private GroupBox groupBox3;
        private MaskedTextBox tbEndX;
        private Label lblEnd;
        private MaskedTextBox tbStartX;
        private Label label3;
        private Button btnApply;
        private Button btnCancel;
        private Button btnClear;
        private TextBox tbMaxPrimaryY;
        private TextBox tbMinPrimaryY;
        private TextBox tbMaxSecondaryY;
        private TextBox tbMinSecondaryY;
        /// <summary>
        /// Designer container for non-control components, released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public DlgGraphAxisFilter(ExpeDataChart.GraphFixedAxis axisFilter)
        {
            InitializeComponent();
            // With a null filter the designer defaults stay, "1" and "100" for the Y boxes and
            // empty date masks, so OK fails on the dates until the user fills them.
            if(axisFilter != null)
            {
                tbMinPrimaryY.Text = axisFilter.MinPrimaryY.ToString("F4");
                tbMaxPrimaryY.Text = axisFilter.MaxPrimaryY.ToString("F4");
                tbMinSecondaryY.Text = axisFilter.MinSecondaryY.ToString("F4");
                tbMaxSecondaryY.Text = axisFilter.MaxSecondaryY.ToString("F4");
                // Prefill writes two-digit hours with "HH"; the parse format's "H" also accepts
                // two digits, so prefilled text parses back.
                tbStartX.Text = axisFilter.StartDate.ToString("MM/dd/yyyy HH:mm:ss");
                tbEndX.Text = axisFilter.EndDate.ToString("MM/dd/yyyy HH:mm:ss");
            }
        }

        private void btnCancel_Click(Object sender, EventArgs e)
        {
            this.Close();
        }

        //Set the result on every case so we don't screw anything up
        private void btnOK_Click(object sender, EventArgs e)
        {
            var confirmed = false;
            // Set first so that any path reaching the end without confirmed restores None instead.
            this.DialogResult = DialogResult.OK;
            try
            {
                double parseTest = 0;

                //Validity Checks
                if(!double.TryParse(tbMinPrimaryY.Text, out parseTest))
                {
                    throw new FormatException("Primary Y Axis Min. value is not valid!");
                }
                // Each property is assigned as soon as its text parses, so a later failure leaves
                // earlier properties already updated.
                MinPrimaryY = parseTest;
                if (!double.TryParse(tbMaxPrimaryY.Text, out parseTest))
                {
                    throw new FormatException("Primary Y Axis Max. value is not valid!");
                }
                MaxPrimaryY = parseTest;
                if (MinPrimaryY >= MaxPrimaryY)
                {
                    throw new ArgumentOutOfRangeException("Primary Y Min. value cannot be greater or equal to Primary Y Max.");
                }

                if (!double.TryParse(tbMinSecondaryY.Text, out parseTest))
                {
                    throw new FormatException("Secondary Y Axis Min. value is not valid!");
                }
                MinSecondaryY = parseTest;
                if (!double.TryParse(tbMaxSecondaryY.Text, out parseTest))
                {
                    throw new FormatException("Secondary Y Axis Max. value is not valid!");
                }
                MaxSecondaryY = parseTest;
                if (MinSecondaryY >= MaxSecondaryY)
                {
                    throw new ArgumentOutOfRangeException("Secondary Y Min. value cannot be greater or equal to Secondary Y Max.");
                }

                //DateTime Parsing checks
                StartDate = DateTime.ParseExact(tbStartX.Text, "MM/dd/yyyy H:mm:ss", CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces);
                // Incomplete masked text makes ParseExact throw FormatException, which is shown as a
                // format error.
                EndDate = DateTime.ParseExact(tbEndX.Text, "MM/dd/yyyy H:mm:ss", CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces);
                // Equal start and end dates are rejected along with reversed ones.
                if (!(StartDate.CompareTo(EndDate) < 0))
                {
                    throw new ArgumentOutOfRangeException("StartDate value cannot be greater or equal to EndDate.");
                }

                //Check if the dates make sense for the recording timeline
                if(DateTime.Compare(StartDate, RecordingStartDate) == -1)
                {
                    // If RecordingStartDate was never set it is DateTime.MinValue, so this check
                    // passes for any parsed date.
                    throw new ArgumentOutOfRangeException($"Start Date value cannot be lesser than Recording Start Date: {RecordingStartDate.ToString("MM/dd/yyyy HH:mm:ss")}.");
                }
                // Read once, so the same instant is used for the check and for the message text.
                var now = DateTime.Now;
                if(DateTime.Compare(EndDate, now) == 1)
                {
                    throw new ArgumentOutOfRangeException($"End Date value cannot be greater than Recording Current Date/Time: {now.ToString("MM/dd/yyyy HH:mm:ss")}.");
                }

                //Add a little bit more to the time, so that the graphs capture the last value of them (they're "closed intervals")
                StartDate = StartDate.AddSeconds(1);
                // Both ends shift by one second, e.g. 10:00:00 to 10:00:05 becomes 10:00:01 to
                // 10:00:06.
                EndDate = EndDate.AddSeconds(1);

                confirmed = true;
            }
            catch (ArgumentOutOfRangeException argOutOfRange)
            {
                MessageBox.Show(argOutOfRange.Message, "Invalid value range!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch(ArgumentNullException argNull)
            {
                MessageBox.Show(argNull.Message, "Null or Empty Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (FormatException argFormat)
            {
                MessageBox.Show(argFormat.Message, "Format Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message, "Unexpected Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            // None cancels the close that the OK button's DialogResult would otherwise trigger.
            if(!confirmed)
                DialogResult = DialogResult.None;
        }

        private void btnClear_Click(object sender, EventArgs e)
        {
            // The Clear button's designer DialogResult of Abort is what the caller receives.
            this.Close();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit dispose, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPrimaryYMax = new System.Windows.Forms.Label();
            this.lblPrimaryYMin = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.tbMaxPrimaryY = new System.Windows.Forms.TextBox();
            this.tbMinPrimaryY = new System.Windows.Forms.TextBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.tbMaxSecondaryY = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.tbMinSecondaryY = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.tbEndX = new System.Windows.Forms.MaskedTextBox();
            this.lblEnd = new System.Windows.Forms.Label();
            this.tbStartX = new System.Windows.Forms.MaskedTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.btnApply = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnClear = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblPrimaryYMax
            // 
            this.lblPrimaryYMax.AutoSize = true;
            this.lblPrimaryYMax.Location = new System.Drawing.Point(16, 61);
            this.lblPrimaryYMax.Name = "lblPrimaryYMax";
            this.lblPrimaryYMax.Size = new System.Drawing.Size(30, 13);
            this.lblPrimaryYMax.TabIndex = 0;
            this.lblPrimaryYMax.Text = "Max.";
            // 
            // lblPrimaryYMin
            // 
            this.lblPrimaryYMin.AutoSize = true;
            this.lblPrimaryYMin.Location = new System.Drawing.Point(16, 32);
            this.lblPrimaryYMin.Name = "lblPrimaryYMin";
            this.lblPrimaryYMin.Size = new System.Drawing.Size(27, 13);
            this.lblPrimaryYMin.TabIndex = 2;
            this.lblPrimaryYMin.Text = "Min.";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.tbMaxPrimaryY);
            this.groupBox1.Controls.Add(this.tbMinPrimaryY);
            this.groupBox1.Controls.Add(this.lblPrimaryYMax);
            this.groupBox1.Controls.Add(this.lblPrimaryYMin);
            this.groupBox1.Location = new System.Drawing.Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(141, 100);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Primary Y Axis";
            // 
            // tbMaxPrimaryY
            // 
            this.tbMaxPrimaryY.Location = new System.Drawing.Point(65, 57);
            this.tbMaxPrimaryY.Name = "tbMaxPrimaryY";
            this.tbMaxPrimaryY.Size = new System.Drawing.Size(56, 20);
            this.tbMaxPrimaryY.TabIndex = 4;
            this.tbMaxPrimaryY.Text = "100";
            // 
            // tbMinPrimaryY
            // 
            this.tbMinPrimaryY.Location = new System.Drawing.Point(65, 28);
            this.tbMinPrimaryY.Name = "tbMinPrimaryY";
            this.tbMinPrimaryY.Size = new System.Drawing.Size(56, 20);
            this.tbMinPrimaryY.TabIndex = 3;
            this.tbMinPrimaryY.Text = "1";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.tbMaxSecondaryY);
            this.groupBox2.Controls.Add(this.label1);
            this.groupBox2.Controls.Add(this.tbMinSecondaryY);
            this.groupBox2.Controls.Add(this.label2);
            this.groupBox2.Location = new System.Drawing.Point(170, 12);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(141, 100);
            this.groupBox2.TabIndex = 5;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Secondary Y Axis";
            // 
            // tbMaxSecondaryY
            // 
            this.tbMaxSecondaryY.Location = new System.Drawing.Point(65, 57);
            this.tbMaxSecondaryY.Name = "tbMaxSecondaryY";
            this.tbMaxSecondaryY.Size = new System.Drawing.Size(56, 20);
            this.tbMaxSecondaryY.TabIndex = 6;
            this.tbMaxSecondaryY.Text = "100";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(16, 61);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(30, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Max.";
            // 
            // tbMinSecondaryY
            // 
            this.tbMinSecondaryY.Location = new System.Drawing.Point(65, 28);
            this.tbMinSecondaryY.Name = "tbMinSecondaryY";
            this.tbMinSecondaryY.Size = new System.Drawing.Size(56, 20);
            this.tbMinSecondaryY.TabIndex = 5;
            this.tbMinSecondaryY.Text = "1";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(16, 32);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(27, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Min.";
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.tbEndX);
            this.groupBox3.Controls.Add(this.lblEnd);
            this.groupBox3.Controls.Add(this.tbStartX);
            this.groupBox3.Controls.Add(this.label3);
            this.groupBox3.Location = new System.Drawing.Point(12, 118);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(190, 95);
            this.groupBox3.TabIndex = 6;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Common X Axis";
            // 
            // tbEndX
            // 
            this.tbEndX.Location = new System.Drawing.Point(65, 51);
            this.tbEndX.Mask = "00/00/0000 90:00:00";
            this.tbEndX.Name = "tbEndX";
            this.tbEndX.Size = new System.Drawing.Size(119, 20);
            this.tbEndX.TabIndex = 3;
            // 
            // lblEnd
            // 
            this.lblEnd.AutoSize = true;
            this.lblEnd.Location = new System.Drawing.Point(7, 55);
            this.lblEnd.Name = "lblEnd";
            this.lblEnd.Size = new System.Drawing.Size(52, 13);
            this.lblEnd.TabIndex = 2;
            this.lblEnd.Text = "End Date";
            // 
            // tbStartX
            // 
            this.tbStartX.Location = new System.Drawing.Point(65, 16);
            this.tbStartX.Mask = "00/00/0000 90:00:00";
            this.tbStartX.Name = "tbStartX";
            this.tbStartX.Size = new System.Drawing.Size(119, 20);
            this.tbStartX.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(7, 20);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(55, 13);
            this.label3.TabIndex = 0;
            this.label3.Text = "Start Date";
            // 
            // btnApply
            // 
            this.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnApply.Location = new System.Drawing.Point(219, 127);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 7;
            this.btnApply.Text = "OK";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(219, 189);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnClear
            // 
            this.btnClear.DialogResult = System.Windows.Forms.DialogResult.Abort;
            this.btnClear.Location = new System.Drawing.Point(219, 158);
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new System.Drawing.Size(75, 23);
            this.btnClear.TabIndex = 8;
            this.btnClear.Text = "Clear";
            this.btnClear.UseVisualStyleBackColor = true;
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // 
            // DlgGraphAxisFilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(331, 232);
            this.Controls.Add(this.btnClear);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgGraphAxisFilter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Set fixed axes values";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
