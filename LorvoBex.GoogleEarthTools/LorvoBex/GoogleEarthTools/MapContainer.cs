using System;
using System.Drawing;
using System.Windows.Forms;

namespace LorvoBex.GoogleEarthTools
{
    /// <summary>
    /// Path of an image that a tool has written.
    /// </summary>
    public class ImageLoadedArgs : EventArgs
    {
        public string path;

        public ImageLoadedArgs(string path)
        {
            this.path = path;
        }
    }

    /// <summary>
    /// Advanced Tools window: captures the Google Earth view as a georeferenced image and rebuilds
    /// an image's world file from its edited .kmlw box. ImageCreated is raised for each image made.
    /// </summary>
    public class MapContainer : Form
    {
        public event ImageLoaded ImageCreated;

        private CaptureGERenderWindow capture = new CaptureGERenderWindow();
        private string imageName = "";
        private Button btnCapture = new Button();
        private Button btnApplyParameters = new Button();

        public MapContainer()
        {
            Text = "LorvoBex Advanced Tools";
            ClientSize = new Size(240, 80);
            btnCapture.Text = "Capture Image";
            btnCapture.SetBounds(10, 10, 220, 25);
            btnCapture.Click += btnCapture_Click;
            btnApplyParameters.Text = "Rebuild World File from .kmlw";
            btnApplyParameters.SetBounds(10, 45, 220, 25);
            btnApplyParameters.Click += btnApplyParameters_Click;
            Controls.Add(btnCapture);
            Controls.Add(btnApplyParameters);
        }

        /// <summary>
        /// name is the base name offered for captured images.
        /// </summary>
        public void Activate(string name)
        {
            imageName = name;
            Activate();
        }

        internal void CaptureImage(string path)
        {
            if (capture.CaptureGlobe(path) && ImageCreated != null)
                ImageCreated(this, new ImageLoadedArgs(path));
        }

        private void btnCapture_Click(object sender, EventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = "jpg (*.jpg)|*.jpg";
            dlg.FileName = imageName + ".jpg";
            if (dlg.ShowDialog() != DialogResult.OK)
                return;
            try
            {
                CaptureImage(dlg.FileName);
            }
            catch (Exception ex)
            {
                MessageBox.Show("The image could not be captured: " + ex.Message, "Capture Image");
            }
        }

        private void btnApplyParameters_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "jpg (*.jpg)|*.jpg";
            if (dlg.ShowDialog() == DialogResult.OK)
                capture.ApplyNewParameters(dlg.FileName);
        }
    }
}
