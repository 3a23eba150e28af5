/*
 * Enumerations for the value kinds, chart series types and coordinate systems that chart settings
 * choose between.
 */
namespace iMESChart
{
    public enum ChartValueType
    {
        value,
        point
    }

    public enum ChartType
    {
        none,
        line,
        bar,
        pie,
        scatter,
        boxplot,
        effectScatter,
        gauge
    }

    public enum CoordinateSystem
    {
        cartesian2d,
        polar,
        geo
    }
}
