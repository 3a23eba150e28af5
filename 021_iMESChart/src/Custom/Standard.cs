/*
 * Holds one shared ArrayValueCustomeSerialization instance for reuse by callers.
 */
using System.Web;

namespace iMESChart.Custom
{
    public static class Standard
    {
        public static ArrayValueCustomeSerialization Serialization_ArrayValue = new ArrayValueCustomeSerialization();
    }
}
