/*
 * Holds the marker types for the start and end of a line and renders the pair itself through
 * overrides, not through per-property Serialization attributes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using iMESChart.Logic;

namespace iMESChart.Option
{
    public class Symbols : ISerialization
    {
        [Description("起點的标记类型")]
        [DefaultValue(Symbol.none)]
        public Symbol Start { get; set; } = Symbol.none;

        [Description("終點的标记类型")]
        [DefaultValue(Symbol.none)]
        public Symbol End { get; set; } = Symbol.none;

        /// <summary>
        /// Writes both enum names as a quoted two-item array. With both left at Symbol.none, the
        /// result is ['none','none']. The setting argument is not read.
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            return "['" + Start.ToString() + "','" + End.ToString() + "']";
        }

        /// <summary>
        /// Returns null, so there is no structured form and the pair exists only as the string
        /// built above.
        /// </summary>
        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            return null;
        }
    }
}
