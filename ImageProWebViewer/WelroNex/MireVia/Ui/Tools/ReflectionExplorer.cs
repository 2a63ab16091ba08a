/*
 * A window filled by a PropertyGrid that shows the properties of whatever object is assigned to
 * ObjectToExplore; reading ObjectToExplore gives back the grid's current object.
 */
namespace WelroNex.MireVia.Ui.Tools
{
    using System.Windows.Forms;

    /// <summary>
    /// Shows the properties of an object in a PropertyGrid.
    /// </summary>
    public class ReflectionExplorer : Form
    {
        private PropertyGrid grdProperties = new PropertyGrid();

        public ReflectionExplorer()
        {
            Text = "ReflectionExplorer";
            grdProperties.Dock = DockStyle.Fill;
            Controls.Add(grdProperties);
        }

        public object ObjectToExplore
        {
            get { return grdProperties.SelectedObject; }
            set { grdProperties.SelectedObject = value; }
        }
    }
}
