/*
 * Selects which station data checks apply.
 */
namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// (固定)y01站必須有上限重量＆(固定)y03站必須有包裝材料(紙箱＆棧板，數量 > 0)
    /// OnlyFirstWork：封裝第1站，只做流程
    /// OnlyFirstBox：封裝第1站，y03站只有包材資料(紙箱＆棧板)
    /// OnlyTwoWeight：封裝第1站，y01站必須有上限重量＆最少重量
    /// OnlyWorkMaterial：y03站必須有包裝材料(紙箱＆棧板)
    /// ExcludedFirstWork：封裝第1站，排除第1站，第2站資料檢核(OnlyTwoWeight)
    /// All：(全部檢核)y01站必須有上&下限重量＆y03站必須有包裝材料(紙箱＆棧板，數量 > 0)
    /// </summary>
    public enum StationDataMode
    {
        /// <summary>
        /// All is set to -1, so the other five members keep the values 0 through 4 and All sorts
        /// below them.
        /// </summary>
        OnlyFirstWork, OnlyFirstBox, OnlyTwoWeight, OnlyWorkMaterial, ExcludedFirstWork, All = -1
    }
}
