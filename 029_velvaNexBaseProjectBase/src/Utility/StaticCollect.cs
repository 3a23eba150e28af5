using velvaNex.Base.ProjectBase.ProjectException;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 類別：Static 過渡集合工具類
    /// </summary>
    /// <CreateDate>2012/10/23</CreateDate>   
    internal class StaticCollect
    {
        private static StaticCollect StaticCollectTemp = null;

        private static object UtilityLock = typeof(StaticCollect);

        /// <summary>
        ///  建構式
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        private StaticCollect()
        {
            // A fresh instance starts with all state flags stopped or cleared.
            // BaseMdi_MessageCount is not reset and keeps its default of 0.
            ResetStaticValue();
        }

        /// <summary>
        ///  取得類別 StaticCollect 實體物件
        /// </summary>
        /// <returns>StaticCollect 實體物件</returns>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal static StaticCollect GetInstance()
        {
            lock (UtilityLock)
            {
                if (StaticCollectTemp == null)
                    StaticCollectTemp = new StaticCollect();
                return StaticCollectTemp;
            }
        }

        /// <summary>
        /// 初始化屬性
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal void ResetStaticValue()
        {
            ResetStaticValue_Children();
            ResetStaticValue_BaseForm();
            ResetStaticValue_MDI();
        }

        /// <summary>
        /// 初始化屬性(For frmIMESBaseForm)
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal void ResetStaticValue_BaseForm()
        {
            BaseForm_ShowWaitFormFlag = false;
            BaseForm_WaitFormMessage = "";
            BaseForm_ProjectFormWait = null;
        }

        /// <summary>
        /// 初始化屬性(For frmIMESBaseMDI)
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal void ResetStaticValue_MDI()
        {
            BaseMdi_SendStatus = HandlerStatus.Stop;
            BaseMdi_ReceiverStatus = HandlerStatus.Stop;
        }

        /// <summary>
        /// 初始化屬性(For frmIMESBaseChildren)
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal void ResetStaticValue_Children()
        {
            BaseChildren_DeliverMessageStatus = HandlerStatus.Stop;
            BaseChildren_DequeueStatus = HandlerStatus.Stop;
            BaseChildren_AckMessageHead = "";
            BaseChildren_WaitAckMode = MessageAckType.Nothing;
            BaseChildren_WaitAckFlag = false;
        }

        /// <summary>
        /// frmIMESBaseChildren 傳遞訊息作業狀態(啟動/進行中/完成/中斷/錯誤)
        /// </summary>
        /// <CreateDate>2011/06/01</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal HandlerStatus BaseChildren_DeliverMessageStatus { get; set; }

        /// <summary>
        /// frmIMESBaseChildren 接收訊息作業狀態(啟動/完成/中斷/錯誤)
        /// </summary>
        /// <CreateDate>2011/06/01</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal HandlerStatus BaseChildren_DequeueStatus { get; set; }

        /// <summary>
        /// frmIMESBaseChildren 等待回覆訊息註頭
        /// </summary>
        /// <CreateDate>2011/06/01</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal string BaseChildren_AckMessageHead { get; set; }

        /// <summary>
        /// frmIMESBaseChildren 目前等待回覆訊息模式
        /// </summary>
        /// <CreateDate>2011/06/01</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal MessageAckType BaseChildren_WaitAckMode { get; set; }

        /// <summary>
        /// frmIMESBaseChildren 是否等待回覆訊息
        /// </summary>
        /// <CreateDate>2011/06/01</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal bool BaseChildren_WaitAckFlag { get; set; }

        /// <summary>
        /// frmIMESBaseForm 是否顯示WaitForm
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal bool BaseForm_ShowWaitFormFlag { get; set; }

        /// <summary>
        /// frmIMESBaseForm 目前WaitForm顯示訊息
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal string BaseForm_WaitFormMessage { get; set; }

        /// <summary>
        /// frmIMESBaseForm 目前WaitForm物件
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate>
        /// <ModifyDate>2012/10/23</ModifyDate>
        internal velvaNex.Base.ProjectBase.Utility.Windows.FormWait BaseForm_ProjectFormWait { get; set; }

        /// <summary>
        /// frmIMESBaseMDI 傳遞訊息作業狀態(啟動/進行中/完成/中斷/錯誤)
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal HandlerStatus BaseMdi_SendStatus { get; set; }

        /// <summary>
        /// frmIMESBaseMDI 接收訊息作業狀態(啟動/完成/中斷/錯誤)
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal HandlerStatus BaseMdi_ReceiverStatus { get; set; }

        /// <summary>
        /// Mdi中已傳送/準備傳遞的訊息個數
        /// </summary>
        /// <CreateDate>2012/10/23</CreateDate> 
        /// <ModifyDate>2012/10/23</createdate>
        internal long BaseMdi_MessageCount { get; set; }
    }
}
