namespace velvaNex.DataObject
{
  /// <summary>
  /// 页面控件类型
  /// </summary>
  public enum ControlType
  {
    /// <summary>
    /// Windows Form程序
    /// </summary>
    Windows,
    /// <summary>
    /// Web Form 程序
    /// </summary>
    Web,
    /// <summary>
    /// Web 控件里面的 Label
    /// </summary>
    WebLabel
  }
}
