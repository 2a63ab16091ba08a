/*
 * Holds a tree of patients, each with studies, series and images, and finds entries in it by ID or
 * UID. Each lookup is a linear search that returns the first match or null. ResetFilenames walks
 * the whole tree so each image rebuilds its URL the next time Filename is read.
 */
using System.Collections.Generic;

namespace ImageProWebViewer
{
	public class DcmDir
	{
        private List<DcmPatient> _patients = new List<DcmPatient>();

        public List<DcmPatient> Patients
		{
			get { return _patients; }
		}

        public void Clear()
        {
            _patients.Clear();
        }

        public DcmPatient GetPatient(string strPatid)
		{
			return _patients.Find(p => p.PatientID == strPatid);
		}

    public DcmStudy GetStudy(string strStudyUID)
		{
			foreach (DcmPatient pat in _patients)
			{
				DcmStudy ds = pat.Studies.Find(s => s.StudyUID == strStudyUID);
				if (ds != null)
					return ds;
			}

			return null;
		}

        
        /// <summary>
        /// Searches every study of every patient in order, so a UID present twice yields the first
        /// one met.
        /// </summary>
        public DcmSeries GetSerie(string strSerieUID)
        {
			foreach (DcmPatient pat in _patients)
			{
				foreach (DcmStudy stu in pat.Studies)
				{
					DcmSeries ds = stu.Series.Find(s => s.SeriesUID == strSerieUID);
					if (ds != null)
						return ds;
				}
			}

			return null;
		}

        public void ResetFilenames()
        {
            Patients.ForEach(pat => pat.ResetFilenames());
        }
    }
}
