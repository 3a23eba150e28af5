/*
 * Groups the toolbox tool settings; it holds only the save-as-image options, tagged with the key
 * "saveAsImage".
 */
using System.ComponentModel;

namespace iMESChart.Option
{
    public class ToolFeature : ISerialization
    {
        
        /// <summary>
        /// 保存为图片。
        /// </summary>
		[Description("保存为图片。")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "saveAsImage")]
        public ToolSaveAsImage SaveAsImage { get; set; } = new ToolSaveAsImage();

    }
}
