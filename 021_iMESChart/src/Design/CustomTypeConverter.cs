using System;
using System.ComponentModel;

namespace iMESChart.Design
{
    /// <summary>
    /// Lets a property grid expand nested option objects into their own editable properties.
    /// </summary>
    public class CustomTypeConverter : TypeConverter
    {
        // Overrides the GetPropertiesSupported method to indicate that  
        // this type supports properties.  
        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        // Override the GetProperties method to return the properties
        // of the value's own type.
        public override
            PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context,
                                                        object value, Attribute[] attributes)
        {
            // Uses the runtime type of the value, so subclasses show their own properties; a null
            // value throws here.
            return TypeDescriptor.GetProperties(value.GetType());
        }
    }

}
