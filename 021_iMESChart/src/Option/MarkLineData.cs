/*
 * Models a mark line as a start point and an end point and serializes it as a two-element array.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;

namespace iMESChart.Option
{
    /// <summary>
    /// MarkLine 组件的数据
    /// </summary>
    public class MarkLineData : ISerialization
    {
        /// <summary>
        /// 起點
        /// </summary>
        [Description("起點")]
        [SerializationAttribute(true, SerializationType.isSerializationObject, "start")]
        public MarkLinePoint Start { get; set; } = new MarkLinePoint();
        /// <summary>
        /// 終點
        /// </summary>
        [Description("終點")]
        [SerializationAttribute(true, SerializationType.isSerializationObject, "end")]
        public MarkLinePoint End { get; set; } = new MarkLinePoint();

        /// <summary>
        /// Builds the dictionary through Structured, then joins its "start" and "end" entries, in
        /// that order, into "[start,end]".
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            Dictionary<string, object> ChildSetting = Structured(setting);
            // These keys must equal the names in the Start and End attributes; a missing key
            // throws KeyNotFoundException.
            string result = $"[{ChildSetting["start"]},{ChildSetting["end"]}]";
            return result;
        }

        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            var tmpoption = Common.Property2Dictionary(Properties, this, setting);
            return tmpoption;
        }

    }
}
