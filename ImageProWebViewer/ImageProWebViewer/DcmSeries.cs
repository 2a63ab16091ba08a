/*
 * Holds one series' images in insertion order and sets each image's back reference to the series
 * when it is added. It builds combined values from the images: a pipe-joined list of their URLs
 * and a thumbnail URL for one representative image.
 */
using System.Collections.Generic;


namespace ImageProWebViewer
{
    public class DcmSeries
	{
        private List<DcmImage> _images = new List<DcmImage>();
        public DcmStudy study;


        private string _seriesUID;
        private string _seriesText;
        private string _seriesNr;
        private int _iInternalUID;

        public string SeriesUID{get{return _seriesUID;} set{_seriesUID = value;}}
        public string SeriesText{get{return _seriesText;} set{_seriesText = value;}}
        public string SeriesNumber{get{return _seriesNr;} set{_seriesNr = value;}}
        public int InternalUID { get { return _iInternalUID; } set { _iInternalUID = value; } }
        public List<DcmImage> Images { get { return _images; } }

        public void AddImage(DcmImage img)
		{
			img.Series = this;
			_images.Add(img);
		}

        public void ResetFilenames()
        {
            Images.ForEach(img => img.ResetFilename());
        }

        /// <summary>
        /// Reading Filename makes each image build and cache its URL if needed; an empty series
        /// yields an empty string.
        /// </summary>
        public string GetFiles()
		{
			List<string> files = new List<string>();
			foreach (DcmImage image in Images)
			{
				files.Add(image.Filename);
			}
			return string.Join("|", files.ToArray());
		}

        public DcmImage GetImage(string strImageUID)
		{
			return Images.Find(i => i.InstanceUID == strImageUID);
		}

        public string GetThumbnail(int widht, int height)
        {
            Programm.Log("GetThumbnail.Start");
            if(Images.Count > 0)
            {
                Programm.Log("  " + Images.Count.ToString() + " images -> die hälfte ist " + (Images.Count/2).ToString());
                // Takes the middle image by integer division: 5 images give index 2, 4 images also
                // give index 2, and 1 image gives index 0.
                return Images[Images.Count / 2].GetThumbnail(widht, height);
            }
            else
            {
                return string.Empty;
            }
        }

    }
}
