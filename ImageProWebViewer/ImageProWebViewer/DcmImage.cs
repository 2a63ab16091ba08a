/*
 * Describes one image of a series and builds WADO request URLs for it: one for the DICOM object
 * itself, cached as the filename, and one for a JPEG thumbnail. Both URLs use the study's own WADO
 * base URL when it is set, else the program-wide one. Both need Series and its study assigned
 * first, as DcmSeries.AddImage and DcmStudy.AddSerie do.
 */
using System.Drawing;

namespace ImageProWebViewer
{
    public class DcmImage
	{
        public DcmSeries Series;
        private string _instanceUID;
        private string _filename = string.Empty;
        private int _instanceNr;
        private int _iInternalUID;
        private Bitmap _icon;

        public string InstanceUID { get { return _instanceUID; } set { _instanceUID = value; } }
        public string Filename 
        { 
            get 
            {
                // The URL is built once and cached, and rebuilt only after ResetFilename empties
                // it, so later changes to the current transfer syntax or quality take effect only
                // after a reset.
                if (string.IsNullOrEmpty(_filename)) _filename = GetFilename();
                return _filename;
            }
        }
        public int InstanceNumber { get { return _instanceNr; } set { _instanceNr = value; } }
        public int InternalUID { get { return _iInternalUID; } set { _iInternalUID = value; } }
        public Bitmap Icon { get { return _icon; } set { _icon = value; } }


		public void ResetFilename()
		{
			_filename = string.Empty;
		}

        private string GetFilename()
        {
            WadoParam param = new WadoParam();
            param.RequestType = WadoParam.enumWadoRequestType.WADO;
        
            param.SeriesUID = Series.SeriesUID;
            param.ObjectUID = InstanceUID;
            param.ContentType = "Application/Dicom";

            // Transfer syntax and quality are set on the request only when the program-wide values
            // are non-empty.
            if (!string.IsNullOrEmpty(Programm.CurrentTransfersyntax)) param.TransferSyntax = Programm.CurrentTransfersyntax;
            if (!string.IsNullOrEmpty(Programm.CurrentQuality)) param.ImageQuality = Programm.CurrentQuality;


			string wadoUrl = Series.study.StudyWadoURL;
			if (string.IsNullOrEmpty(wadoUrl))
				wadoUrl = Programm.WadoURL;

			return wadoUrl + param.ToURLParameterString(WadoParam.enumValidationMode.OptionalStudyUID);
		}

		public string GetThumbnail(int width, int height)
		{
            Programm.Log("DcmImage.GetThumbnail.Start");

            WadoParam param = new WadoParam();
			param.RequestType = WadoParam.enumWadoRequestType.WADO;

			param.SeriesUID = Series.SeriesUID;
			param.ObjectUID = InstanceUID;
			param.ContentType = "Image/Jpeg";
			param.Columns = width;
			param.Rows = height;
			param.ImageQuality = "75";
			// Thumbnails get a fixed quality of 75 and an empty annotation array, unlike the
			// object request built in GetFilename.
			param.Annotation = new string[] { };

			string wadoUrl = Series.study.StudyWadoURL;
			if (string.IsNullOrEmpty(wadoUrl))
				wadoUrl = Programm.WadoURL;

			string outVal = wadoUrl + param.ToURLParameterString(WadoParam.enumValidationMode.OptionalStudyUID);
            Programm.Log("DcmImage.GetThumbnail.Return " + outVal);
            return outVal;
		}
	}
}
