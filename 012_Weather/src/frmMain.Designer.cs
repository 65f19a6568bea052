namespace Weather {
    partial class frmMain {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if(disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.txtPlace = new System.Windows.Forms.TextBox();
            this.btnSearch = new System.Windows.Forms.Button();
            this.lstPlaces = new System.Windows.Forms.ListBox();
            this.rbCelsius = new System.Windows.Forms.RadioButton();
            this.rbFahrenheit = new System.Windows.Forms.RadioButton();
            this.btnUpdate = new System.Windows.Forms.Button();
            this.picIcon = new System.Windows.Forms.PictureBox();
            this.lblTemp = new System.Windows.Forms.Label();
            this.lblText = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // txtPlace
            // 
            this.txtPlace.Location = new System.Drawing.Point(12, 12);
            this.txtPlace.Name = "txtPlace";
            this.txtPlace.Size = new System.Drawing.Size(220, 20);
            this.txtPlace.TabIndex = 0;
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new System.Drawing.Point(238, 10);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(75, 23);
            this.btnSearch.TabIndex = 1;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // lstPlaces
            // 
            this.lstPlaces.Location = new System.Drawing.Point(12, 40);
            this.lstPlaces.Name = "lstPlaces";
            this.lstPlaces.Size = new System.Drawing.Size(301, 95);
            this.lstPlaces.TabIndex = 2;
            // 
            // rbCelsius
            // 
            this.rbCelsius.Checked = true;
            this.rbCelsius.Location = new System.Drawing.Point(12, 144);
            this.rbCelsius.Name = "rbCelsius";
            this.rbCelsius.Size = new System.Drawing.Size(80, 20);
            this.rbCelsius.TabIndex = 3;
            this.rbCelsius.TabStop = true;
            this.rbCelsius.Text = "Celsius";
            // 
            // rbFahrenheit
            // 
            this.rbFahrenheit.Location = new System.Drawing.Point(98, 144);
            this.rbFahrenheit.Name = "rbFahrenheit";
            this.rbFahrenheit.Size = new System.Drawing.Size(90, 20);
            this.rbFahrenheit.TabIndex = 4;
            this.rbFahrenheit.Text = "Fahrenheit";
            // 
            // btnUpdate
            // 
            this.btnUpdate.Location = new System.Drawing.Point(238, 142);
            this.btnUpdate.Name = "btnUpdate";
            this.btnUpdate.Size = new System.Drawing.Size(75, 23);
            this.btnUpdate.TabIndex = 5;
            this.btnUpdate.Text = "Update";
            this.btnUpdate.Click += new System.EventHandler(this.btnUpdate_Click);
            // 
            // picIcon
            // 
            this.picIcon.Location = new System.Drawing.Point(12, 174);
            this.picIcon.Name = "picIcon";
            this.picIcon.Size = new System.Drawing.Size(64, 64);
            this.picIcon.TabStop = false;
            // 
            // lblTemp
            // 
            this.lblTemp.Font = new System.Drawing.Font("Microsoft Sans Serif", 20F);
            this.lblTemp.Location = new System.Drawing.Point(82, 174);
            this.lblTemp.Name = "lblTemp";
            this.lblTemp.Size = new System.Drawing.Size(231, 36);
            // 
            // lblText
            // 
            this.lblText.Location = new System.Drawing.Point(82, 214);
            this.lblText.Name = "lblText";
            this.lblText.Size = new System.Drawing.Size(231, 24);
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(12, 246);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(301, 20);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(325, 274);
            this.Controls.Add(this.txtPlace);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.lstPlaces);
            this.Controls.Add(this.rbCelsius);
            this.Controls.Add(this.rbFahrenheit);
            this.Controls.Add(this.btnUpdate);
            this.Controls.Add(this.picIcon);
            this.Controls.Add(this.lblTemp);
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.lblStatus);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "frmMain";
            this.Text = "Weather";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.picIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.TextBox txtPlace;
        private System.Windows.Forms.Button btnSearch;
        private System.Windows.Forms.ListBox lstPlaces;
        private System.Windows.Forms.RadioButton rbCelsius;
        private System.Windows.Forms.RadioButton rbFahrenheit;
        private System.Windows.Forms.Button btnUpdate;
        private System.Windows.Forms.PictureBox picIcon;
        private System.Windows.Forms.Label lblTemp;
        private System.Windows.Forms.Label lblText;
        private System.Windows.Forms.Label lblStatus;
    }
}
