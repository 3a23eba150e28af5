/*
 * Turns an object into text by reading its property named exactly "Value" from the supplied list;
 * a null value gives an empty string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace iMESChart.Custom
{
    public class ArrayValueCustomeSerialization : CustomeSerialization
    {
        public string Serialization(Object instance,PropertyInfo[] Properties, Dictionary<string, object> setting)
        {
            var ValueProperty = Properties.Where(p => p.Name == "Value").ToList();
            var ValueValue = ValueProperty[0].GetValue(instance);

            return ValueValue != null ? ValueValue.ToString() : "";
        }
    }
}
