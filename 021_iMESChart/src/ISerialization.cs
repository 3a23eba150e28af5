/*
 * Base for serializable chart option classes: each instance renders its attributed properties
 * either as object-literal text or as a dictionary that a parent embeds.
 */
using iMESChart.Design;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Linq;

namespace iMESChart
{
    [TypeConverter(typeof(CustomTypeConverter))]
    public abstract class ISerialization
    {
        protected PropertyInfo[] Properties { get; set; }
        public ISerialization()
        {
            // GetType() here gives the runtime subclass, so that subclass's properties are cached;
            // notuse members are filtered later by Property2Dictionary.
            Properties = GetType().GetProperties().Where(p => p.GetCustomAttribute(Common._Attribute) != null && (p.GetCustomAttribute(Common._Attribute) as SerializationAttribute).AutoSerialization).ToArray();
        }

        public virtual string Serialization(Dictionary<string, object> setting)
        {
            string str = "";
            Dictionary<string, object> dic = Common.Property2Dictionary(Properties, this, setting);
            Common.Dictionary2JavaScriptString(dic, ref str, true);
            return str;
        }

        public virtual Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            return Common.Property2Dictionary(Properties, this, setting);
        }
    }
}
