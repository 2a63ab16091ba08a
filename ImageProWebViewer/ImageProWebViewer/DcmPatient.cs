/*
 * Holds one patient's name, ID, birth date and studies. AddStudy sets the study's back reference
 * to the patient before adding it, so studies should go through AddStudy rather than Studies.Add.
 */
using System;
using System.Collections.Generic;

namespace ImageProWebViewer
{
    public class DcmPatient
    {
        private List<DcmStudy> _studies = new List<DcmStudy>();
        private string _patientName;
        private string _patientID;
        private DateTime _dtBorn;

        public string Name 
        {
            get {return _patientName;} 
            set {_patientName = value;}
        }

        public string PatientID 
        { 
            get{return _patientID;} 
            set{_patientID = value;}
        }

        public DateTime Born 
        { 
            get {return _dtBorn;} 
            set {_dtBorn = value;}
        }

        public List<DcmStudy> Studies { get { return _studies; } }

        public void AddStudy(DcmStudy study)
		{
			study.patient = this;
			_studies.Add(study);
		}


	    public DcmStudy GetStudy(string strStudyUID)
		{
			return Studies.Find(s => s.StudyUID == strStudyUID);
		}

		/// <summary>
		/// Collects each study's AccNr once, in study order. Because AccNr falls back to the
		/// StudyUID, a study without an accession number contributes its UID instead.
		/// </summary>
		public List<string> GetAccessionNbrs()
		{
			List<string> list = new List<string>();

			foreach (DcmStudy study in _studies)
			{
				if (!list.Contains(study.AccNr))
					list.Add(study.AccNr);
			}

			return list;
		}

        public void ResetFilenames()
        {
            Studies.ForEach(stu => stu.ResetFilenames());
        }
    }
} // end namespace
