namespace velvaNex.Base.ProjectBase.Utility.Windows
{
    partial class FormWait
    {
        /// <summary>
        /// 設計工具所需的變數
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清除任何使用中的資源
        /// </summary>
        /// <param name="disposing">是否應處置 Managed 資源</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form 設計工具產生的程式碼

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWait));
            this.LableMsg = new System.Windows.Forms.Label();
            this.LabelLoad = new System.Windows.Forms.Label();
            this.LabelImg = new System.Windows.Forms.Label();
            this.TimerReckon = new System.Windows.Forms.Timer(this.components);
            this.panelMain = new System.Windows.Forms.Panel();
            this.panelMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // LableMsg
            // 
            this.LableMsg.Dock = System.Windows.Forms.DockStyle.Top;
            this.LableMsg.Location = new System.Drawing.Point(0, 0);
            this.LableMsg.Margin = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.LableMsg.Name = "LableMsg";
            this.LableMsg.Size = new System.Drawing.Size(375, 87);
            this.LableMsg.TabIndex = 0;
            this.LableMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // LabelLoad
            // 
            this.LabelLoad.BackColor = System.Drawing.Color.Black;
            this.LabelLoad.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.LabelLoad.ForeColor = System.Drawing.Color.White;
            this.LabelLoad.Location = new System.Drawing.Point(0, 159);
            this.LabelLoad.Margin = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.LabelLoad.Name = "LabelLoad";
            this.LabelLoad.Size = new System.Drawing.Size(375, 39);
            this.LabelLoad.TabIndex = 1;
            this.LabelLoad.Text = "查詢時間：00分 00秒";
            this.LabelLoad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // LabelImg
            // 
            this.LabelImg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LabelImg.Image = ((System.Drawing.Image)(resources.GetObject("LabelImg.Image")));
            this.LabelImg.Location = new System.Drawing.Point(0, 87);
            this.LabelImg.Margin = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.LabelImg.Name = "LabelImg";
            this.LabelImg.Size = new System.Drawing.Size(375, 72);
            this.LabelImg.TabIndex = 2;
            this.LabelImg.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // TimerReckon
            // 
            this.TimerReckon.Interval = 1000;
            this.TimerReckon.Tick += new System.EventHandler(this.TimerReckon_Tick);
            // 
            // panelMain
            // 
            this.panelMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panelMain.Controls.Add(this.LabelImg);
            this.panelMain.Controls.Add(this.LableMsg);
            this.panelMain.Controls.Add(this.LabelLoad);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(379, 202);
            this.panelMain.TabIndex = 3;
            // 
            // FormWait
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(12F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(379, 202);
            this.ControlBox = false;
            this.Controls.Add(this.panelMain);
            this.Font = new System.Drawing.Font("新細明體", 15F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.Name = "FormWait";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "等待中... ...";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormWait_FormClosing);
            this.Load += new System.EventHandler(this.FormWait_Load);
            this.panelMain.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Label LableMsg;
        private System.Windows.Forms.Label LabelLoad;
        private System.Windows.Forms.Label LabelImg;
        private System.Windows.Forms.Timer TimerReckon;
        private System.Windows.Forms.Panel panelMain;
    }
}
