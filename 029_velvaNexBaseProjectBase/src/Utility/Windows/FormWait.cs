/*
 * A topmost waiting window that shows an optional message and counts elapsed seconds on a
 * one-second timer. Loading it starts the timer and marks it open. It refuses every close until
 * SetCloseFormFlag has been called, and then a close stops the timer and marks it closed. Callers
 * set the text through WaitMessage, which also restarts the count, and read IsShowDialog to check
 * whether the window is open.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility.Windows
{
    /// <summary>
    /// 類別：WaitForm顯示類別
    /// </summary>
    /// <CreateDate>2011/06/22</CreateDate>      
    public partial class FormWait : Form
    {
        // 目前時間記數
        private int TimeCount = 0;

        // 目前Form顯示的訊息
        private string MessageData = "";
        
        // 目前是否顯示Form
        private SwitchStatus IsShowForm = SwitchStatus.Close;

        // 是否進行關閉Form(給外部使用)
        private bool CloseFormFlag = false;      

        /// <summary>
        /// 類別：建構中的WaitForm
        /// </summary>
        /// <CreateDate>2011/06/22</CreateDate>
        public FormWait()
        {
            InitializeComponent();
            IsShowForm = SwitchStatus.Close;
            CloseFormFlag = false;
            MessageData = "";
            TimeCount = 0;
        }

        /// <summary>
        /// 載入事件(顯示訊息、設定啟動及紀錄)
        /// </summary>
        /// <CreateDate>2011/06/22</CreateDate>
        private void FormWait_Load(object sender, EventArgs e)
        {
            // The window is marked open and the one-second timer starts when the form first loads,
            // not when it is constructed.
            this.IsShowForm = SwitchStatus.Open;
            this.TimerReckon.Enabled = true;
            this.TimerReckon.Start();

            // A blank or whitespace-only message hides the message label. The timer label and
            // image remain visible.
            if (this.MessageData.ToString().Trim() == "")
            {
                this.LableMsg.Visible = false;
                this.LableMsg.Text = "";
            }
            else
            {
                this.LableMsg.Visible = true;
                this.LableMsg.Text = this.MessageData;
            }

            //偏移（上移WaitForm高度）
            this.Location = new Point(this.Location.X, this.Location.Y - this.Size.Height);
            // The pending message is cleared after use, but the label keeps its text until
            // WaitMessage is set again.
            this.MessageData = "";
        }

        /// <summary>
        /// 關閉作業
        /// </summary>
        /// <CreateDate>2011/06/22</CreateDate>
        private void FormWait_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Without the flag, every close attempt is cancelled and the window stays up. Once
            // SetCloseFormFlag has run, the flag is never reset, so the next close stops the timer
            // and marks the window closed.
            if (this.CloseFormFlag)
            {
                this.TimerReckon.Stop();
                this.TimerReckon.Enabled = false;
                this.IsShowForm = SwitchStatus.Close;
            }
            else
                e.Cancel = true;
        }

        /// <summary>
        /// 時間記錄
        /// </summary>
        /// <param name="sender">視窗來源</param>
        /// <param name="e">EventArgs</param>
        /// <CreateDate>2011/06/22</CreateDate>
        private void TimerReckon_Tick(System.Object sender, System.EventArgs e)
        {
            //時間記數
            this.TimeCount++;

            // Under 60 ticks, only seconds are shown. From 60 on, the text shows minutes and
            // seconds: 125 ticks gives 2 minutes 5 seconds.
            if (this.TimeCount < 60)
                this.LabelLoad.Text = "查詢時間：" + this.TimeCount + "秒";
            else
                this.LabelLoad.Text = "查詢時間：" + this.TimeCount / 60 + "分 " + this.TimeCount % 60 + "秒";
        }

        /// <summary>
        /// Form顯示訊息屬性
        /// </summary>
        /// <CreateDate>2011/06/22</CreateDate>
        public string WaitMessage
        {
            set
            {
                this.MessageData = value;
                this.LableMsg.Text = value;
                // Setting a new message restarts the elapsed count. The timer label updates on the
                // next tick.
                this.TimeCount = 0;
            }
        }

        /// <summary>
        /// 設定關閉 WaitForm方法(僅關閉旗標，未進行實際動作)
        /// </summary>
        public void SetCloseFormFlag()
        {
            // Only the flag changes here; the caller must still call Close for the window to go
            // away.
            this.CloseFormFlag = true;           
        }
        /// <summary>
        /// 取得目前表單顯示狀態
        /// </summary>
        public SwitchStatus IsShowDialog
        {
            get
            {
                // Reports Open from Load until a close is allowed, and Close before and after
                // that.
                return this.IsShowForm;
            }
        }       
    }
}
