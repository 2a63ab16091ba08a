/*
 * Holds one study's metadata, its series and an optional study-specific WADO base URL that its
 * images prefer over the program-wide one. AddSerie sets each series' back reference, and GetFiles
 * chains down through the series to every image URL in the study.
 */
using System;
using System.Collections.Generic;


namespace ImageProWebViewer
{
    public class DcmStudy
	{
        private List<DcmSeries> _series = new List<DcmSeries>();
        public DcmPatient patient;


        private string _studyUID;
        private string _studyDescription;
        private string _modality;
        private DateTime _dtStudyDate;
        private string _accnr;
        private string _wadoUrl;
        private int _iInternalUID;

        public string StudyUID { get { return _studyUID; } set { _studyUID = value; } }
        public string StudyDescription { get { return _studyDescription; } set { _studyDescription = value; } }
        public string Modality { get { return _modality; } set { _modality = value; } }
        public DateTime StudyDate { get { return _dtStudyDate; } set { _dtStudyDate = value; } }
        public string AccNr
        {
            get
            {
                // A null or empty accession number falls back to the StudyUID, so callers get a
                // value whenever the UID is set.
                if (string.IsNullOrEmpty(_accnr)) return StudyUID;
                return _accnr;
            }
           set
           {
               _accnr = value;
           }
        }


        public string StudyWadoURL
        {
            get { return _wadoUrl; }
            set { _wadoUrl = value; }
        }

        public int InternalUID { get { return _iInternalUID; } set { _iInternalUID = value; } }
        public List<DcmSeries> Series { get { return _series; } }

        public void AddSerie(DcmSeries serie)
		{
			serie.study = this;
			_series.Add(serie);
		}

        public void ResetFilenames()
        {
            Series.ForEach(ser => ser.ResetFilenames());
        }

        public string GetFiles()
		{
			List<string> files = new List<string>();
			foreach (DcmSeries serie in Series)
			{
				files.Add(serie.GetFiles());
			}

			// Joins the per-series strings with the same pipe separator, giving one flat list. A
			// series without images still adds an empty entry: series with URL a and with no
			// images give "a|".
			return string.Join("|", files.ToArray());
		}



        public DcmSeries GetSerie(string strSerieUID)
		{
			return Series.Find(s => s.SeriesUID == strSerieUID);
		}

        /// <summary>
        /// Returns the InternalUID of each series, in series order.
        /// </summary>
        public int[] GetIDsOfSeries()
        {
            List<int> list = new List<int>();

            foreach (DcmSeries item in Series)
            {
                list.Add(item.InternalUID);
            }

            return list.ToArray();
        }
    }
} // end namespace
