/*
 * Holds the parameters of a WADO image request and turns them into a URL query string. Callers
 * fill in the properties, then call ToURLParameterString, which first runs Validate with the
 * chosen mode and returns an empty string if required identifiers are missing. The constructor
 * sets markers for options that are not given: zero rows or columns, and decimal.MinValue window
 * values. These markers keep those parameters out of the query. The content type picks the branch:
 * types ending in "dicom" send transfer syntax and quality, and other types send rendering options
 * such as annotation, size and window.
 */
using System;
using System.Web;
using System.Collections.Generic;

namespace ImageProWebViewer
{
    /// <summary>
    /// WADO参数
    /// </summary>
    class WadoParam
    {
        /// <summary>
        /// 请求方式
        /// </summary>
        public enum enumWadoRequestType
        {
            /// <summary>
            /// 无
            /// </summary>
            none,
            /// <summary>
            /// WADO
            /// </summary>
            WADO,
        }

        /// <summary>
        /// 验证方式
        /// </summary>
        [Flags]
        public enum enumValidationMode
        {
            /// <summary>
            /// 强验证
            /// </summary>
            Strong,
            /// <summary>
            /// 可选择性检查StudyUID
            /// </summary>
            OptionalStudyUID,
        }

        /// <summary>
        /// Sets the "not given" markers. A zero size is skipped by the query builder,
        /// decimal.MinValue makes ContainsWindow false, and quality "0" means uncompressed and is
        /// left out for non-DICOM content.
        /// </summary>
        public WadoParam()
        {
            _rows = 0;
            _columns = 0;
            // decimal.MinValue marks that no window is set, and ContainsWindow compares against
            // it.
            _windowCenter = decimal.MinValue;
            _windowWidth = decimal.MinValue;
            _imageQuality = "0";
        }

        #region 数据域
        private enumWadoRequestType _requestType;
        private string _studyUID;
        private string _seriesUID;
        private string _objectUID;
        private string _contentType;
        private bool _anonymize;
        private string[] _annotation;
        private int _rows;
        private int _columns;
        private decimal _windowCenter;
        private decimal _windowWidth;
        private string _imageQuality;
        private string _transferSyntax;

        /// <summary>
        /// 请求方式
        /// </summary>
        public enumWadoRequestType RequestType
        {
            get { return _requestType; }
            set { _requestType = value; }
        }

        /// <summary>
        /// Study的唯一ID
        /// </summary>
        public string StudyUID
        {
            get { return _studyUID; }
            set { _studyUID = value; }
        }

        /// <summary>
        /// Series的唯一ID
        /// </summary>
        public string SeriesUID
        {
            get { return _seriesUID; }
            set { _seriesUID = value; }
        }

        /// <summary>
        /// Instance的唯一ID
        /// </summary>
        public string ObjectUID
        {
            get { return _objectUID; }
            set { _objectUID = value; }
        }

        /// <summary>
        /// 请求的内容类型
        /// </summary>
        public string ContentType
        {
            get { return _contentType; }
            set { _contentType = value; }
        }

        /// <summary>
        /// 是否对于返回的内容进行匿名化处理,处理的项目根据返回的文件类型而定
        /// </summary>
        public bool Anonymize
        {
            get { return _anonymize; }
            set { _anonymize = value; }
        }

        public const string cAnnotationPatient = "patient";
        public const string cAnnotationTechnique = "technique";

        /// <summary>
        /// 在图片类型的DICOM对象上进行文本注释
        /// </summary>
        public string[] Annotation
        {
            get { return _annotation; }
            set { _annotation = value; }
        }

        /// <summary>
        /// 如果进行compression/scaling则:
        /// 1、如果只申明一个Rows和一个Columns，将适应目标放置原始的高宽比绘制图像
        /// 2、如果两个值都有申明，那么图像函数强制按照图像原始纵横比绘制图像，按比例压缩/拉伸
        /// </summary>
        public int Rows
        {
            get { return _rows; }
            set { _rows = value; }
        }

        /// <summary>
        /// 如果进行compression/scaling则:
        /// 1、如果只申明一个Rows和一个Columns，将适应目标放置原始的高宽比绘制图像
        /// 2、如果两个值都有申明，那么图像函数强制按照图像原始纵横比绘制图像，按比例压缩/拉伸
        /// 由于从一个非方形盒子图像绘制到另外一个非方形盒子图像，原始图像将被缩放，可能会失真
        /// </summary>
        public int Columns
        {
            get { return _columns; }
            set { _columns = value; }
        }

        /// <summary>
        /// 窗口中心点
        /// </summary>
        public decimal WindowCenter
        {
            get { return _windowCenter; }
            set { _windowCenter = value; }
        }

        /// <summary>
        /// 窗口宽度
        /// </summary>
        public decimal WindowWidth
        {
            get { return _windowWidth; }
            set { _windowWidth = value; }
        }

        /// <summary>
        /// True only when both center and width differ from the decimal.MinValue marker. Setting
        /// false resets both to the marker, while setting true changes nothing, so a window is set
        /// by assigning WindowCenter and WindowWidth.
        /// </summary>
        public bool ContainsWindow
        {
            get { return _windowCenter != decimal.MinValue && _windowWidth != decimal.MinValue; }
            set
            {
                if (!value)
                {
                    _windowCenter = decimal.MinValue;
                    _windowWidth = decimal.MinValue;
                }
            }
        }

        /// <summary>
        /// 图像压缩质量,0为raw，uncompressed，100为最好，其余取值为JPEG质量参数
        /// </summary>
        public string ImageQuality
        {
            get { return _imageQuality; }
            set { _imageQuality = value; }
        }

        /// <summary>
        /// 请求文件的压缩传输语法:
        /// 1.2.840.10008.1.2.1,1.2.840.10008.1.2.2,1.2.840.10008.1.2,1.2.840.10008.1.2.4.70,1.2.840.10008.1.2.4.50,
        /// 1.2.840.10008.1.2.4.91,1.2.840.10008.1.2.5,1.2.840.10008.1.2.4.90
        /// </summary>
        public string TransferSyntax
        {
            get { return _transferSyntax; }
            set { _transferSyntax = value; }
        }
        #endregion

        /// <summary>
        /// Fails when RequestType is none, or when SeriesUID or ObjectUID is null or empty.
        /// StudyUID is also required unless the mode has the OptionalStudyUID bit.
        /// </summary>
        public bool Validate(enumValidationMode eValidateionMode)
        {
            if (RequestType == enumWadoRequestType.none)
                return false;

            // Strong has the value zero, so the mask test only sees the OptionalStudyUID bit, and
            // passing Strong always requires StudyUID.
            if ((eValidateionMode & enumValidationMode.OptionalStudyUID) != enumValidationMode.OptionalStudyUID)
                if (string.IsNullOrEmpty(StudyUID))
                    return false;
            if (string.IsNullOrEmpty(SeriesUID))
                return false;
            if (string.IsNullOrEmpty(ObjectUID))
                return false;
            return true;
        }

        /// <summary>
        /// Builds "?" followed by name=value pairs joined by "&amp;", or returns an empty string
        /// when Validate fails. For example, WADO in OptionalStudyUID mode with an empty StudyUID,
        /// series "1.2", object "1.3", content type "image/jpeg" and Rows 256 gives
        /// "?requestType=WADO&amp;seriesUID=1.2&amp;objectUID=1.3&amp;contentType=image%2fjpeg&amp;rows=256".
        /// </summary>
        public string ToURLParameterString(enumValidationMode eValidation)
        {
            if (!Validate(eValidation))
                return string.Empty;

            List<string> paraList = new List<string>();
            paraList.Add(string.Format("requestType={0}", this.RequestType.ToString()));
            // The study UID is left out when empty, which Validate only allows under
            // OptionalStudyUID.
            if (!string.IsNullOrEmpty(StudyUID))
                paraList.Add(string.Format("studyUID={0}", this.StudyUID));
            paraList.Add(string.Format("seriesUID={0}", this.SeriesUID));
            paraList.Add(string.Format("objectUID={0}", this.ObjectUID));
            // Only the content type is URL-encoded; UIDs and other values are inserted as they
            // are.
            paraList.Add(string.Format("contentType={0}", HttpUtility.UrlEncode(this.ContentType)));
            if (this.Anonymize)
                paraList.Add("anonymize=yes");

            // ContentType must be non-null here because ToLower is called on it. The comparison
            // ignores case, so "application/DICOM" also takes this branch.
            if (this.ContentType.ToLower().EndsWith("dicom"))
            {
                if (!string.IsNullOrEmpty(this.TransferSyntax))
                    paraList.Add(string.Format("transferSyntax={0}", this.TransferSyntax));
                // Any non-empty quality is sent, including the default "0".
                if (!string.IsNullOrEmpty(this.ImageQuality))
                    paraList.Add(string.Format("imageQuality={0}", this.ImageQuality));
            }
            else
            {
                if (this.Annotation != null)
                    if (this.Annotation.Length > 0)
                        paraList.Add(string.Format("annotation={0}", string.Join(",", this.Annotation)));
                // Zero or negative sizes are treated as not given.
                if (this.Rows > 0)
                    paraList.Add(string.Format("rows={0}", this.Rows));
                if (this.Columns > 0)
                    paraList.Add(string.Format("columns={0}", this.Columns));
                if (this.ContainsWindow)
                {
                    paraList.Add(string.Format("windowCenter={0}", this.WindowCenter));
                    paraList.Add(string.Format("windowWidth={0}", this.WindowWidth));
                }
                // ImageQuality must parse as an integer in this branch, or int.Parse throws; "0"
                // and negative values are left out.
                if (int.Parse(this.ImageQuality) > 0)
                    paraList.Add(string.Format("imageQuality={0}", this.ImageQuality));
            }
            return "?" + string.Join("&", paraList.ToArray());
        }
    }
}
