/*
 * Exposes a numeric command interface for a host: ExecuteFunction maps an integer id to an action
 * on a single UIMain window, which DoStart creates and DoClose disposes, and every other command
 * returns silently while that window does not exist. Most commands carry one string whose first
 * character is the field delimiter for the rest, so each parser skips that character, splits on it
 * and passes typed fields to UIMain. Settings live in a static dictionary shared by all instances.
 * Static Log helpers append timestamped lines to files beside the executing assembly under one
 * lock.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.IO;
using System.Xml;

namespace ImageProWebViewer
{
  public class Programm
  {
    /// <summary>
    /// Static, so values written through any instance or through the static properties are seen by
    /// all of them.
    /// </summary>
    static Dictionary<string, string> lstSettings = new Dictionary<string, string>();
    private enum enumEvent
    {
      eNone = 0
    }
    private enum enumFunction
    {
      eNone = 0,
      eStart = 1,
      eStop = 2,
      eClear = 3,
      eSetLayout = 4,
      eDisplay = 5,
      eAddReport = 6,
      eAddPatient = 7,
      eAddStudy = 8,
      eAddSerie = 9,
      eAddImages = 10,
      eAddXML = 11,
      eRecorderInit = 12,
      eRecorderClose = 13,
      eOpenAllFolders = 14,
      eOpenAllImagesInOneFolder = 15,
    }

    /// <summary>
    /// Null until eStart and again after eStop; every handler below checks it before use.
    /// </summary>
    private UIMain _objUIMain;


    /// <summary>
    /// Static and public, so one handler is shared by the whole process and can also be replaced
    /// directly.
    /// </summary>
    public static EventHandler ImageProEvent;

    public static void SetImageProEvent(EventHandler objImageProEvent)
    {
      ImageProEvent = objImageProEvent;
    }

    /// <summary>
    /// The integer is passed as the sender, boxed, with empty event args, so a handler has to unbox
    /// the sender to read the value. With no handler set, nothing happens.
    /// </summary>
    public static void RaiseImageProEvent(int iParam)
    {
      if (ImageProEvent != null)
        ImageProEvent(iParam, EventArgs.Empty);
    }

    #region Settings
    /// <summary>
    /// Inserts or overwrites, so setting the same key twice keeps only the last value.
    /// </summary>
    private static void SetSetting(string strKey, string strValue)
    {
      if (lstSettings.ContainsKey(strKey))
        lstSettings[strKey] = strValue;
      else
        lstSettings.Add(strKey, strValue);
    }

    /// <summary>
    /// An unknown key yields an empty string rather than an exception.
    /// </summary>
    private static string GetSetting(string strKey)
    {
      if (lstSettings.ContainsKey(strKey))
        return lstSettings[strKey];
      return string.Empty;
    }

    public static string LogoPathName
    {
      set { SetSetting("LogoPathName", value); }
      get { return GetSetting("LogoPathName"); }
    }
    public static string WadoURL
    {
      set { SetSetting("WadoURL", value); }
      get { return GetSetting("WadoURL"); }
    }
    public static string RecorderUserId
    {
      set { SetSetting("RecorderUserId", value); }
      get { return GetSetting("RecorderUserId"); }
    }
    public static string RecorderWebserviceUrl
    {
      set { SetSetting("RecorderWebserviceUrl", value); }
      get { return GetSetting("RecorderWebserviceUrl"); }
    }
    /// <summary>
    /// Unlike the properties above, this and CurrentQuality keep their own static fields and do not
    /// go through the settings dictionary.
    /// </summary>
    static string _currentTransfersyntax = "1.2.840.10008.1.2.4.57";
    public static string CurrentTransfersyntax
    {
      set { _currentTransfersyntax = value; }
      get { return _currentTransfersyntax; }
    }
    static string _currentQuality = "";
    public static string CurrentQuality
    {
      set { _currentQuality = value; }
      get { return _currentQuality; }
    }


    
    #endregion


    /// <summary>
    /// Instance entry point for hosts that hold a Programm object; it writes into the same static
    /// dictionary.
    /// </summary>
    public void SetSettingValue(string strKey, string strValue)
    {
      SetSetting(strKey, strValue);
    }

    /// <summary>
    /// Ids outside the handled cases, including 0, fall through the switch and do nothing. Every
    /// call is logged first, even an unknown id.
    /// </summary>
    public void ExecuteFunction(int iFunction, string strParam)
    {
      Programm.Log("Execute Function with id " + iFunction.ToString() + " and param " + strParam);
      switch ((enumFunction)iFunction)
      {
        case enumFunction.eStart: DoStart(); break;
        case enumFunction.eStop: DoClose(); break;
        case enumFunction.eSetLayout: SetLayout(strParam); break;
        case enumFunction.eClear: Clear(); break;
        case enumFunction.eDisplay: DisplayGrid(); break;
        case enumFunction.eAddPatient: AddPatient(strParam); break;
        case enumFunction.eAddStudy: AddStudy(strParam); break;
        case enumFunction.eAddSerie: AddSerie(strParam); break;
        case enumFunction.eAddImages: AddImages(strParam); break;
        case enumFunction.eAddXML: AddXML(strParam); break;
        case enumFunction.eAddReport: AddReport(strParam); break;
        case enumFunction.eRecorderInit: RecorderInit(strParam); break;
        case enumFunction.eRecorderClose: RecorderClose(); break;
        case enumFunction.eOpenAllFolders: OpenAllFolders(); break;
        case enumFunction.eOpenAllImagesInOneFolder: OpenAllImagesInOneFolder(); break;
      }
    }

    /// <summary>
    /// Example: "|12|34" loses its first character to give "12|34", which splits on '|' into
    /// ["12","34"], so iUser is 12 and iPat is 34. An empty string fails on indexing, and
    /// non-numeric fields fail in int.Parse.
    /// </summary>
    private void RecorderInit(string strParam)
    {
      if (_objUIMain == null)
        return;

      //Param: char-delimiter + user + delimiter + patient

      string[] lstParams = strParam.Substring(1).Split(strParam[0]);
      // Fewer than two fields means the call is ignored; extra fields are ignored too.
      if (lstParams.Length < 2)
        return;
      int iUser = int.Parse(lstParams[0]);
      int iPat = int.Parse(lstParams[1]);
      _objUIMain.RecorderInit(iUser, iPat);
    }

    private void RecorderClose()
    {
      if (_objUIMain == null)
        return;
      _objUIMain.RecorderClose();
    }

    /// <summary>
    /// Reuses an existing window, so a repeated start only shows it again.
    /// </summary>
    private void DoStart()
    {
      if (_objUIMain == null)
        _objUIMain = new UIMain();
      _objUIMain.Show();
    }

    /// <summary>
    /// Disposing and clearing the field means the next eStart builds a fresh UIMain.
    /// </summary>
    private void DoClose()
    {
      Programm.Log("DoClose() start");
      if (_objUIMain == null)
        return;
      _objUIMain.Close();
      _objUIMain.Dispose();
      _objUIMain = null;
      Programm.Log("DoClose() fertig");
    }

    private void SetLayout(string strParam)
    {
      if (_objUIMain == null)
        return;
      _objUIMain.SetLayout(strParam);
    }

    private void Clear()
    {
      if (_objUIMain == null)
        return;
      _objUIMain.ClearDicomDir();
    }

    private void DisplayGrid()
    {
      if (_objUIMain == null)
        return;
      _objUIMain.DisplayDicomDir();
    }

    private void OpenAllFolders()
    {
      if (_objUIMain == null)
        return;
      _objUIMain.OpenAllFolders();
    }

    private void OpenAllImagesInOneFolder()
    {
      if (_objUIMain == null)
        return;
      _objUIMain.OpenAllImagesInOneFolder();
    }

    private void AddPatient(string strParam)
    {
      if (_objUIMain == null)
        return;
      string strPatID = "";
      DateTime dt = DateTime.Today;
      string strPatName = "";

      //Param: char-delimiter + patid + delimiter + date + delimiter + name

      string[] lstParams = strParam.Substring(1).Split(strParam[0]);
      if (lstParams.Length < 3) return;
      strPatID = lstParams[0];
      dt = DateTime.Parse(lstParams[1]);
      strPatName = lstParams[2];
      _objUIMain.AddPatient(strPatName, dt, strPatID);
    }

    private void AddStudy(string strParam)
    {
      if (_objUIMain == null)
        return;
      string strPatID;
      string strStudyID;
      string strAccessionNumber;
      string strStudyDescription;
      DateTime tmExamdate;
      string strType;
      int iNoSeries;
      string strReferingPysician = string.Empty;

      //Param: char-delimiter + patid + delimiter + studyid + delimiter + accessionnumber + delimiter + studydescription + delimiter + date + delimiter + type + delimiter + noseriesexpected + delimiter + referingphysician

      string[] lstParams = strParam.Substring(1).Split(strParam[0]);
      // The first seven fields are required; the eighth, the referring physician, is optional and
      // stays empty when absent.
      if (lstParams.Length < 7) return;
      strPatID = lstParams[0];
      strStudyID = lstParams[1];
      strAccessionNumber = lstParams[2];
      strStudyDescription = lstParams[3];
      tmExamdate = DateTime.Parse(lstParams[4]);
      strType = lstParams[5];
      iNoSeries = int.Parse(lstParams[6]);
      if (lstParams.Length >= 8)
        strReferingPysician = lstParams[7];
      _objUIMain.AddStudy(strPatID, strStudyID, strType, strStudyDescription, tmExamdate, strAccessionNumber, iNoSeries, strReferingPysician);
    }

    private void AddSerie(string strParam)
    {
      if (_objUIMain == null)
        return;
      string strUID_Study;
      string strUID;
      string strSeriesDescription;
      string strBodyPart;
      int iNoFrames;

      //Param: char-delimiter + studyuid + delimiter + seriesuid + delimiter + SeriesDescription + delimiter + Body part + delimiter + number of slices

      string[] lstParams = strParam.Substring(1).Split(strParam[0]);
      // The fifth field is parsed as an integer and passed to UIMain as the frame count.
      if (lstParams.Length < 5) return;
      strUID_Study = lstParams[0];
      strUID = lstParams[1];
      strSeriesDescription = lstParams[2];
      strBodyPart = lstParams[3];
      iNoFrames = int.Parse(lstParams[4]);
      _objUIMain.AddSerie(strUID_Study, strUID, strSeriesDescription, strBodyPart, iNoFrames);
    }

    /// <summary>
    /// Each piece produced by the outer split is handed whole to AddSingleImage, which again treats
    /// that piece's first character as its delimiter.
    /// </summary>
    private void AddImages(string strParam)
    {
      if (_objUIMain == null)
        return;

      //Param: [char-delimiter] {[serieuid] + delimiter + [sopuid] + delimiter + [number of frames] + delimiter + [number of instance]} + delimiter + ...

      string[] lstImages = strParam.Substring(1).Split(strParam[0]);
      foreach (string strImage in lstImages)
      {
        AddSingleImage(strImage);
      }
    }

    private void AddSingleImage(string strParam)
    {
      if (_objUIMain == null)
        return;
      string strSerieUID;
      string strSOPUID;
      int iNoFrames;
      int iNoInstance;

      //Param: char-delimiter + serieuid + delimiter + sopuid + delimiter + number of frames + delimiter + number of Instance

      string[] lstParams = strParam.Substring(1).Split(strParam[0]);
      // A piece with fewer than four fields is skipped without an error, while the other pieces
      // are still processed.
      if (lstParams.Length < 4) return;
      strSerieUID = lstParams[0];
      strSOPUID = lstParams[1];
      iNoFrames = int.Parse(lstParams[2]);
      iNoInstance = int.Parse(lstParams[3]);
      _objUIMain.AddImage(strSerieUID, strSOPUID, iNoFrames, iNoInstance);
    }

    /// <summary>
    /// The input is wrapped in a root element so that several sibling elements parse as one
    /// document. Children are handled in document order.
    /// </summary>
    private void AddXML(string strXML)
    {
      if (_objUIMain == null)
        return;
      XmlDocument objXMLDoc = new XmlDocument();
      objXMLDoc.LoadXml(string.Format("<root>{0}</root>", strXML));
      foreach (XmlNode objNode in objXMLDoc.DocumentElement.ChildNodes)
      {
        // Names are matched case-insensitively by prefix, so for example "Patient" and "patients"
        // both count. Each element's value attribute carries the same delimited string as the
        // direct commands, and elements matching no prefix are skipped.
        if (objNode.Name.ToLower().StartsWith("patient"))
        {
          AddPatient(objNode.Attributes["value"].Value);
        }
        else if (objNode.Name.ToLower().StartsWith("study"))
        {
          AddStudy(objNode.Attributes["value"].Value);
        }
        else if (objNode.Name.ToLower().StartsWith("serie"))
        {
          AddSerie(objNode.Attributes["value"].Value);
        }
        else if (objNode.Name.ToLower().StartsWith("image"))
        {
          AddSingleImage(objNode.Attributes["value"].Value);
        }
      }
    }

    /// <summary>
    /// Returns an empty string when the attribute is missing.
    /// </summary>
    private string GetAttValueString(XmlAttribute objAtt)
    {
      if (objAtt == null)
        return string.Empty;
      return objAtt.Value;
    }

    /// <summary>
    /// Returns the current time when the attribute is missing; otherwise the text goes through
    /// DateTime.Parse.
    /// </summary>
    private DateTime GetAttValueDate(XmlAttribute objAtt)
    {
      if (objAtt == null)
        return DateTime.Now;
      return DateTime.Parse(objAtt.Value);
    }

    /// <summary>
    /// Returns 0 when the attribute is missing; otherwise the text goes through int.Parse.
    /// </summary>
    private int GetAttValueInt(XmlAttribute objAtt)
    {
      if (objAtt == null)
        return 0;
      return int.Parse(objAtt.Value);
    }

    private void AddReport(string strParam)
    {
      if (_objUIMain == null)
        return;
      _objUIMain.AddReport(strParam);
    }

    /// <summary>
    /// The thumbnail loader logs from its own thread, so writes to a log file take turns.
    /// </summary>
    private static readonly object objLogLock = new object();

    /// <summary>
    /// Each call opens, appends to and closes the file, which is named relative to the assembly
    /// folder, not the working directory.
    /// </summary>
    public static void Log(string strText)
    {
      lock (objLogLock)
        File.AppendAllText(Programm.AbsolutePath("log.log"), DateTime.Now.ToString() + "\t" + strText + Environment.NewLine);
    }

    public static void LogRecorder(string strText)
    {
      lock (objLogLock)
        File.AppendAllText(Programm.AbsolutePath("logRecorder.log"), DateTime.Now.ToString() + "\t" + strText + Environment.NewLine);
    }

    /// <summary>
    /// Resolves against the folder of the executing assembly's file.
    /// </summary>
    public static string AbsolutePath(string strFilename)
    {
      return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), strFilename);
    }
  }
}
