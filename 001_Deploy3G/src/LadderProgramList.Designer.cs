namespace Deploy3G
{
    partial class LadderProgramList
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ListLadderPrograms = new System.Windows.Forms.CheckedListBox();
            this.Export = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // ListLadderPrograms
            // 
            this.ListLadderPrograms.CheckOnClick = true;
            this.ListLadderPrograms.FormattingEnabled = true;
            this.ListLadderPrograms.Location = new System.Drawing.Point(31, 22);
            this.ListLadderPrograms.Name = "ListLadderPrograms";
            this.ListLadderPrograms.Size = new System.Drawing.Size(269, 244);
            this.ListLadderPrograms.TabIndex = 0;
            this.ListLadderPrograms.SelectedIndexChanged += new System.EventHandler(this.ListLadderPrograms_SelectedIndexChanged);
            // 
            // Export
            // 
            this.Export.Location = new System.Drawing.Point(189, 312);
            this.Export.Name = "Export";
            this.Export.Size = new System.Drawing.Size(75, 23);
            this.Export.TabIndex = 1;
            this.Export.Text = "Export";
            this.Export.UseVisualStyleBackColor = true;
            this.Export.Click += new System.EventHandler(this.Export_Click);
            // 
            // LadderProgramList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(359, 389);
            this.Controls.Add(this.Export);
            this.Controls.Add(this.ListLadderPrograms);
            this.Name = "LadderProgramList";
            this.Text = "LadderProgramList";
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.CheckedListBox ListLadderPrograms;
        private System.Windows.Forms.Button Export;
    }
}
