/*
 * Turns the key/value map sent for a chart click into typed event data. Missing or unparsable
 * indices become -1, and a bracketed value becomes a point.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace iMESChart
{
    public class iMESChartClickEventArgs : EventArgs
    {
        public ChartValueType ChartValueType { get; private set; }
        public ChartType ChartType { get; private set; }
        public int ChartIndex { get; private set; }
        public string ChartName { get; private set; } = "";
        public int DataIndex { get; private set; }
        public string DataName { get; private set; } = "";
        public string DataValue { get; private set; } = "";
        public object Value { get; private set; } = null;
        public PointF PointValue { get; private set; } = PointF.Empty;

        public iMESChartClickEventArgs()
            : base()
        {
            // Value is the default kind; only a parsed point changes it.
            ChartValueType = ChartValueType.value;
        }
        public iMESChartClickEventArgs(Dictionary<string, object> obj)
            : this()
        {
            // A null map leaves every field at its default, with both indices 0.
            if (obj == null) return;
            ChartType flag = ChartType.none;
            int index = -1;
            // seriesType must name a ChartType member; otherwise the type is none.
            if (obj.ContainsKey("seriesType") && Enum.TryParse(obj["seriesType"].ToString(), out flag))
                ChartType = flag;
            else ChartType = ChartType.none;
            if (obj.ContainsKey("seriesIndex") && int.TryParse(obj["seriesIndex"].ToString(), out index))
                ChartIndex = index;
            else ChartIndex = -1;
            if (obj.ContainsKey("seriesName"))
                ChartName = obj["seriesName"].ToString();
            if (obj.ContainsKey("value"))
            {
                string val = obj["value"].ToString();
                bool isPoint = false;
                try
                {
                    // For "[3,4.5]" the brackets are removed and the parts split on commas, giving
                    // PointValue (3,4.5). Extra parts are ignored, so "[1,2,3]" gives (1,2).
                    if (val.Contains("[") && val.Contains("]"))
                    {
                        string[] xy = val.Replace("[", "").Replace("]", "").Split(',');
                        PointF p = PointF.Empty;
                        if (xy.Length >= 2)
                        {
                            p = new PointF(Convert.ToSingle(xy[0]), Convert.ToSingle(xy[1]));
                            PointValue = p;
                            Value = p;
                            isPoint = true;
                            ChartValueType = ChartValueType.point;
                        }
                    }
                }
                catch (Exception) { }
                // A single number such as "[5]", or a conversion error, falls back to keeping the
                // raw text in DataValue and Value.
                if (!isPoint)
                {
                    DataValue = val;
                    Value = val;
                }
            }
            // dataIndex is read on its own; an absent or non-integer value gives -1.
            if (obj.ContainsKey("dataIndex") && int.TryParse(obj["dataIndex"].ToString(), out index))
                DataIndex = index;
            else DataIndex = -1;
            if (obj.ContainsKey("name"))
                DataName = obj["name"].ToString();
        }
    }
}
