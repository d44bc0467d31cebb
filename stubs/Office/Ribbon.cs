// Stand-in for the Office shared library (Microsoft.Office.Core): the ribbon and custom task pane contracts
// between an Office host and a COM add-in. The host (stubs/ExcelHost) implements IRibbonUI, IRibbonControl
// and ICTPFactory; the add-in implements IRibbonExtensibility and ICustomTaskPaneConsumer.
namespace Microsoft.Office.Core
{
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    public interface IRibbonControl
    {
        string Id { get; }
        string Tag { get; }
        object Context { get; }
    }

    public interface IRibbonUI
    {
        void Invalidate();
        void InvalidateControl(string ControlID);
    }

    public interface ICustomTaskPaneConsumer
    {
        void CTPFactoryAvailable(ICTPFactory CTPFactoryInst);
    }

    public interface ICTPFactory
    {
        CustomTaskPane CreateCTP(string CTPAxID, string CTPTitle, [System.Runtime.InteropServices.Optional] object CTPParentWindow);
    }

    /// <summary>A pane the host shows beside the workbook, holding the add-in's control.</summary>
    public class CustomTaskPane
    {
        public CustomTaskPane(string aTitle, object aContentControl) { Title = aTitle; ContentControl = aContentControl; }
        public string Title { get; }
        public object ContentControl { get; }
        public bool Visible { get; set; }
        public int Width { get; set; }
        public void Delete() { Visible = false; }
    }
}
