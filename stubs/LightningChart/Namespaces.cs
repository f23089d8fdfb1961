// Stand-in for the LightningChart chart library: namespaces the parts import (C# needs them to exist) and that hold no
// type the parts call.
namespace Arction.WinForms.Charting.Panning { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.Series2D { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.Views.ViewXY.Tools { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.Views.ViewXYZ { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.ToolStrip { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.ViewsLayout { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.Visuals { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.LineSeries { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.Markers { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.FillPatterns { internal static class NamespaceHolder { } }
namespace Arction.WinForms.Charting.LineStyles { internal static class NamespaceHolder { } }
