/*
 * Defines the click-event handler signature: a sender plus iMESChartClickEventArgs.
 */
using iMESChart.Option;

namespace iMESChart
{
    public delegate void iMESChartClickHandler(object sender, iMESChartClickEventArgs e);
}
