/*
 * Builds chart options for a WinForms control from designer-editable component properties and
 * passes them to HTML generation. ChartRefresh calls Serialization, which reads the component
 * properties through a cached reflection list and produces a JSON-style string. It then passes
 * that string through SetOptions, which can log it to a temp file and then calls CreateHtml under
 * a fresh GUID. When auto-axis applies, Serialization builds one category X axis and one value Y
 * axis from the line and bar chart data, serializes them, and then empties both axis collections
 * again. Close deletes each path listed in Files and ignores any errors.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using iMESChart.Design;
using iMESChart.Option;

namespace iMESChart
{
    public partial class MESChart
    {
        #region _privates

        private const string TW = "ZH-TW";

        /// <summary>
        /// Filled in the constructor with only the public instance properties declared on MESChart
        /// itself. Inherited control properties are left out before the list goes to
        /// Common.Property2Dictionary.
        /// </summary>
        private PropertyInfo[] Properties { get; set; }

        /// <summary>
        /// Paths that Close tries to delete.
        /// </summary>
        private List<string> Files = new List<string>();

        /// <summary>
        /// Set to true by every SetOptions call and never reset in this class.
        /// </summary>
        private bool Already { get; set; } = false;

        /// <summary>
        /// Read from the Log app setting in the constructor. When true, SetOptions writes each
        /// options string to a debug file.
        /// </summary>
        private bool LogFlag { get; set; } = false;

        /// <summary>
        /// Null by default, in which case GetHtmlFileBytes returns null.
        /// </summary>
        private byte[] HtmlFileBytes { get; set; } = null;

        #endregion

        #region Properties

        /// <summary>
        /// Each component property carries a Serialization attribute holding an enum value and a
        /// lowercase key such as title, legend or series. These attributed properties reach
        /// Common.Property2Dictionary through the cached Properties list.
        /// </summary>
        [Category("iMESChart")]
        [Description("标题组件，包含主标题和副标题")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isSerializationObject, "title")]
        public Title Title { get; set; } = new Title();

        [Category("iMESChart")]
        [Description("图例组件展现了不同系列的标记(symbol)，颜色和名字。可以通过点击图例控制哪些系列不显示")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isStructuredObject, "legend")]
        public Legend Legend { get; set; } = new Legend();

        [Category("iMESChart")]
        [Description("提示框组件")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isStructuredObject, "tooltip")]
        public Option.ToolTip ToolTip { get; set; } = new Option.ToolTip();

        [Category("iMESChart")]
        [Description("图例")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(typeof(ChartCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "series")]
        public ChartCollection Charts { get; set; } = new ChartCollection();

        /// <summary>
        /// The setter is private, so callers can change the collection's contents but cannot
        /// replace the collection.
        /// </summary>
        [Category("iMESChart")]
        [Description("直角坐标系内绘图网格，单个 grid 内最多可以放置上下两个 X 轴，左右两个 Y 轴。可以在网格上绘制折线图，柱状图，散点图")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(typeof(GridCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "grid")]
        public GridCollection Grids { get; private set; } = new GridCollection();

        /// <summary>
        /// If this and Axis_Y are both empty when auto-axis applies, Serialization fills them only
        /// for the duration of one serialization.
        /// </summary>
        [Category("iMESChart")]
        [Description("直角坐标系 grid 中的 x 轴，一般情况下单个 grid 组件最多只能放上下两个 x 轴")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(typeof(AxisCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "xAxis")]
        public AxisCollection Axis_X { get; private set; } = new AxisCollection();

        [Category("iMESChart")]
        [Description("直角坐标系 grid 中的 y 轴，一般情况下单个 grid 组件最多只能放左右两个 y 轴")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(typeof(AxisCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "yAxis")]
        public AxisCollection Axis_Y { get; private set; } = new AxisCollection();

        [Category("iMESChart")]
        [Description("工具栏。内置有导出图片，数据视图，动态类型切换，数据区域缩放，重置五个工具。")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isStructuredObject, "toolbox")]
        public ToolBox ToolBox { get; set; } = new ToolBox();

        [Category("iMESChart")]
        [Description("dataZoom 组件 用于区域缩放，从而能自由关注细节的数据信息，或者概览数据整体，或者去除离群点的影响。现在支持这几种类型的 dataZoom 组件：内置型数据区域缩放组件（dataZoomInside）：内置于坐标系中，使用户可以在坐标系上通过鼠标拖拽、鼠标滚轮、手指滑动（触屏上）来缩放或漫游坐标系。滑动条型数据区域缩放组件（dataZoomSlider）：有单独的滑动条，用户在滑动条上进行缩放或漫游。框选型数据区域缩放组件（dataZoomSelect）：提供一个选框进行数据区域缩放。即 toolbox.feature.dataZoom，配置项在 toolbox 中。")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor(typeof(DataZoomCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "dataZoom")]
        public DataZoomCollection DataZoom { get; private set; } = new DataZoomCollection();

        /// <summary>
        /// Only takes effect when Axis_X and Axis_Y are both empty and Charts holds at least one
        /// ICoordinateSystem chart that is not a ScatterChart.
        /// </summary>
        [Category("iMESChart")]
        [Description("自动建立二维坐标Axis,并且把所有图例整理在同一个坐标系统,只支援Line、Bar,并且图例的AxisIndex只能是0")]
        public bool AutoCreateAxis { get; set; } = true;

        [Category("iMESChart")]
        [Description("自定義Javascript")]
        [DefaultValue("")]
        public string Js { get; set; } = "";
        #endregion

        public MESChart()
        {
            InitializeComponent();
            Properties = typeof(MESChart).GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly);

            // A missing appSettings section, a missing Log key (which gives a null entry) or a
            // value Convert.ToBoolean rejects all end up in the empty catch. In each case LogFlag
            // stays false.
            try
            {
                System.Configuration.Configuration config = System.Configuration.ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location);
                System.Configuration.AppSettingsSection app = config.GetSection("appSettings") as System.Configuration.AppSettingsSection;
                System.Configuration.KeyValueConfigurationCollection appCollection = app.Settings;
                string sLog = appCollection["Log"].Value;
                if (!string.IsNullOrEmpty(sLog))
                {
                    LogFlag = Convert.ToBoolean(sLog);
                }
            }
            catch (Exception)
            {

            }
        }

        public void SetOptions(string options)
        {
            // The same GUID names the debug file and is passed to CreateHtml, so a log file can be
            // matched to its HTML output.
            String guid = System.Guid.NewGuid().ToString();
            if (LogFlag)
            {
                string debugLogFileName = guid + "_debug.txt";
                // For example, a GUID g gives the file g_debug.txt inside a fixed subfolder of the
                // user's temp directory.
                string debugLogFilePath = Path.Combine(Path.GetTempPath(), "Zentelix", "iMESChart", debugLogFileName);
                CreateFile(options, debugLogFilePath);
            }

            CreateHtml(options, guid);
            Already = true;
        }

        public void ChartRefresh()
        {
            // Serialization is passed as a method group, so InvariantNumbers receives the delegate
            // rather than a finished string.
            string options = InvariantNumbers(Serialization);
            this.SetOptions(options);
        }


        public void Clear()
        {
            // An empty object literal goes through the same path as a refresh, including debug
            // logging and a new GUID.
            SetOptions("{}");
        }

        public void Close()
        {
            try
            {
                // Each delete has its own try, so a locked or failing file does not stop the
                // remaining deletions.
                foreach(string file in Files)
                {
                    try
                    {
                        if (File.Exists(file))
                            File.Delete(file);
                    }
                    catch (Exception)
                    {

                    }
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Returns a fresh copy, so callers cannot change the stored array.
        /// </summary>
        public byte[] GetHtmlFileBytes()
        {
            byte[] buffer = null;
            if (HtmlFileBytes != null)
            {
                buffer = new byte[HtmlFileBytes.Length];
                HtmlFileBytes.CopyTo(buffer, 0);
            }
            return buffer;
        }

        private string Serialization()
        {
            // Keys are matched case-insensitively. Chart, AutoCreateAxis and, with auto-axis,
            // SharedCoordinatesColumns are handed to Common.Property2Dictionary alongside the
            // properties.
            Dictionary<string, object> setting = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            setting["Chart"] = Charts;
            setting["AutoCreateAxis"] = AutoCreateAxis;
            string json = "";

            bool isAutoAxis = false;
            bool hasCoordinateSystem = Charts.ToList().Where(c => c is ICoordinateSystem && !(c is ScatterChart)).Count() > 0;

            if (AutoCreateAxis && hasCoordinateSystem && Axis_X.Count <= 0 && Axis_Y.Count <= 0)
            {
                Serialization_AutoAxis(setting);
                isAutoAxis = true;
            }
            var dic = Common.Property2Dictionary(Properties, this, setting);

            Common.Dictionary2JavaScriptString(dic, ref json, true);
            // Clearing afterwards keeps the generated axes from looking like user-set axes. The
            // next refresh therefore sees empty collections and rebuilds them from the current
            // data.
            if (isAutoAxis)
            {
                Axis_X.Clear();
                Axis_Y.Clear();
            }
            return json;
        }

        /// <summary>
        /// Collects the distinct item-field values of every line and bar chart into one category X
        /// axis, and pairs it with a single value Y axis. For example, a line chart with item
        /// values A, B, A and a bar chart with B, C give an X axis with three entries: A, B and C.
        /// </summary>
        private void Serialization_AutoAxis(Dictionary<string, object> setting)
        {
            Axis axisX = new Axis { Type = AxisType.category };
            Axis axisY = new Axis { Type = AxisType.value };

            HashSet<string> columns = new HashSet<string>();
            setting["SharedCoordinatesColumns"] = columns;
            foreach (var item in Charts)
            {
                // This test is stricter than hasCoordinateSystem. A chart that is not ICartesian2d
                // still enables auto-axis but contributes no category values.
                if (item is ICoordinateSystem && item is ICartesian2d && !(item is ScatterChart))
                {
                    if (item is LineChart)
                    {
                        // The chart is skipped without error unless its DataSource is set,
                        // Field_Item is non-empty and the table has that column.
                        if ((item as LineChart).DataSource != null && !string.IsNullOrEmpty((item as LineChart).Field_Item) && (item as LineChart).DataSource.Columns.Contains((item as LineChart).Field_Item))
                        {
                            // A DBNull cell becomes an empty string, so it adds one empty
                            // category.
                            foreach (DataRow dr in (item as LineChart).DataSource.Rows)
                                columns.Add(dr[(item as LineChart).Field_Item].ToString());

                        }
                    }
                    else if (item is BarChart)
                    {
                        if ((item as BarChart).DataSource != null && !string.IsNullOrEmpty((item as BarChart).Field_Item) && (item as BarChart).DataSource.Columns.Contains((item as BarChart).Field_Item))
                        {
                            foreach (DataRow dr in (item as BarChart).DataSource.Rows)
                                columns.Add(dr[(item as BarChart).Field_Item].ToString());
                        }
                    }
                }
            }

            foreach (string data in columns)
            {
                axisX.Data.Add(new AxisData { Value = data });
            }
            // Exactly one axis is added to each collection, so charts can only reference axis
            // index 0.
            Axis_X.Add(axisX);
            Axis_Y.Add(axisY);
        }
    }
}
