using Autodesk.AutoCAD.Runtime;

namespace Xsect2Surf
{
    public class MainXsect
    {
        /// <summary>
        /// Opens the cross-section set editor as a modal window.
        /// </summary>
        [CommandMethod("Xsect2Surf")]
        public static void Xsect2Surf()
        {
            XSectionSetEditor editor = new XSectionSetEditor();
            Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(editor);
        }
    }
}
