using iMESChart.Custom;
using System.Drawing.Design;

namespace iMESChart.Option
{
}
