/// <summary>
/// 回傳的錯誤訊息樣式
/// </summary>
public enum MessageLevel
{
    /// <summary>
    /// 偵錯訊息
    /// </summary>
    DEBUG,
    /// <summary>
    /// 錯誤
    /// </summary>
    ERROR,
    /// <summary>
    /// 訊息
    /// </summary>
    INFO,
    /// <summary>
    /// 失敗
    /// </summary>
    FAIL,
}
