/*
 * Marks a property for serialization, naming its formatter through SerializationType and its
 * output path through Key.
 */
using System;

namespace iMESChart
{
    class SerializationAttribute : Attribute
    {
        /// <summary>
        /// With the defaults a property stays unserialized until AutoSerialization is set and a
        /// type other than notuse is given.
        /// </summary>
        public bool AutoSerialization { set; get; } = false;
        public SerializationType SerializationType { set; get; } = SerializationType.notuse;
        public string Key { set; get; } = "";
        public SerializationAttribute()
        {
        }
        public SerializationAttribute(bool autoSerialization, SerializationType serializationType, string key)
            : this()
        {
            AutoSerialization = autoSerialization;
            SerializationType = serializationType;
            Key = key;
        }
        // The fourth flag is given only on class-level attributes, which are never read.
        public SerializationAttribute(bool autoSerialization, SerializationType serializationType, string key, bool classLevel) : this(autoSerialization, serializationType, key) { }
    }
}
