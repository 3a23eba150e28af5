// Namespaces the files import but take nothing from; declared empty so those using lines resolve.
namespace iMESChart.Logic { }
namespace iMESChart.Drawing.Charts { }
namespace iMESChart.Renders { }
namespace iMESChart.Tools { }
namespace iMESChart.Grid { }
